/*
 * Wraps one report object obtained from the accounting application's reporting service. It passes
 * file names, criteria and key values through to that report, and limits the output mode to PDF
 * preview or printer before Run executes it.
 */
using System;
using Sage.Accounting.Reporting;

namespace Sage.Web.Services.Framework
{
    public class SageReport
    {
        #region Constructors
        public SageReport()
        {
            ReportingService service = Sage.Accounting.Application.ReportingService;

            _oReport = service.CreateReport();
            // Goes through the property so that the same mode check applies from the start.
            OutputMode = OutputModeEnum.PDFPreview;
        }

        #endregion

        #region Methods

        public void Run()
        {
            // Only an empty string is rejected here; a null file name passes this check and
            // reaches the report's Run.
            if (FileName == String.Empty)
                throw new ArgumentException("The Report Name has not been specified");

            try
            {
                _oReport.Run();
            }
            catch ( Exception )
            {
                Console.WriteLine("HELLO");
                // A bare throw rethrows the same exception with its stack trace kept.
                throw;
            }
        }

        #endregion
        #region Properties
        public string FileName
        {
            get
            {
                return _oReport.FileName;
            }
            set
            {
                _oReport.FileName = value;
            }
        }

        public string OutputFileName
        {
            get
            {
                return _oReport.OutputFileName;
            }
            set
            {
                _oReport.OutputFileName = value;
            }
        }

        public OutputModeEnum OutputMode
        {
            get
            {
                return _oReport.OutputMode;
            }
            set
            {
                // Any mode other than PDFPreview or Printer is replaced by PDFPreview without an
                // error, so reading OutputMode back may give a different value from the one set.
                switch ( value )
                {
                    case OutputModeEnum.PDFPreview:
                    case OutputModeEnum.Printer:
                        break;
                    default:
                        value = OutputModeEnum.PDFPreview;
                        break;
                }

                _oReport.OutputMode = value;
            }
        }

        /// <summary>
        /// Criteria and KeyValues have no setters; callers fill the report's own objects returned
        /// here before calling Run.
        /// </summary>
        public Criteria Criteria
        {
            get
            {
                return _oReport.Criteria;
            }
        }

        public KeyValues KeyValues
        {
            get
            {
                return _oReport.KeyValues;
            }
        }

        #endregion

        #region Private Definitions

        private Report _oReport ;

        #endregion
    }
}
