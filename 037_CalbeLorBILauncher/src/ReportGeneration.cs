using System;
using System.Diagnostics;
using Microsoft.Office.Interop.Excel;
using Microsoft.Win32;

namespace CalbeLor.BILauncher
{
    /// <summary>
    /// Opens a BI report workbook in Excel for a company and records it in the launcher's list of
    /// open reports ([path, Excel's process id]), so that the next launch of the same report finds
    /// it open. The title names the company and when its cubes were last processed.
    /// </summary>
    public class ReportGeneration
    {
        public ReportGeneration(string reportPath, string companyName, string[] lastProcessed, string[,] openReportList)
        {
            Excel = new Application(InstalledExcelVersion());
            Workbook = Excel.Workbooks.Open(reportPath);
            Excel.Visible = true;
            Title = string.Format("{0} - {1} (data as at {2}) {3}", Workbook.Name, companyName, lastProcessed[0], lastProcessed[1]).TrimEnd();

            // Excel runs in this process here, so its process id is this process's.
            for (int i = 0; i <= openReportList.GetUpperBound(0); i++)
            {
                if (string.IsNullOrEmpty(openReportList[i, 0]))
                {
                    openReportList[i, 0] = reportPath;
                    openReportList[i, 1] = Process.GetCurrentProcess().Id.ToString();
                    break;
                }
            }
        }

        public Application Excel { get; private set; }
        public Workbook Workbook { get; private set; }
        public string Title { get; private set; }

        /// <summary>The installed Excel's version ("12.0") from HKCR\Excel.Application\CurVer ("Excel.Application.12").</summary>
        private static string InstalledExcelVersion()
        {
            using (RegistryKey key = Registry.ClassesRoot.OpenSubKey(@"excel.application\CurVer"))
            {
                string curVer = (string)key.GetValue("");
                return curVer.Substring(curVer.LastIndexOf('.') + 1) + ".0";
            }
        }
    }
}
