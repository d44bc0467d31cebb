// Stand-in for the ERP report engine, which can't be had: a report records its file, mode and criteria,
// and Run writes them as text to OutputFileName; nothing is rendered or printed.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;

namespace Sage.Accounting.Reporting
{
    public enum OutputModeEnum { PDFPreview, Printer, Report }

    public class Criterion
    {
        public string Name { get; set; }
        public object Type { get; set; }
        public object Low { get; set; }
        public object High { get; set; }
    }

    public class Criteria : List<Criterion> { }

    public class KeyValues : Dictionary<string, object> { }

    public class Report
    {
        private readonly Criteria _criteria = new Criteria();
        private readonly KeyValues _keyValues = new KeyValues();

        public string FileName { get; set; }
        public string OutputFileName { get; set; }
        public OutputModeEnum OutputMode { get; set; }
        public Criteria Criteria { get { return _criteria; } }
        public KeyValues KeyValues { get { return _keyValues; } }

        public void Run()
        {
            if (!string.IsNullOrEmpty(OutputFileName))
            {
                File.WriteAllLines(OutputFileName, new[] { FileName, OutputMode.ToString() }
                    .Concat(_criteria.Select(c => c.Name + ": " + c.Low + " - " + c.High)).ToArray());
            }
        }
    }

    public class ReportingService
    {
        public Report CreateReport() { return new Report(); }
    }
}
