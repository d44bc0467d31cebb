/*
 * Classifies and lists spreadsheet files by extension. A fixed extension list, built in the static
 * constructor, is used by position: 0 is the legacy format, 1 the newer one and 2 the
 * macro-enabled one. The public, mutable currentexcelversion chooses between them: below 12 only
 * the legacy extension is valid, and from 12 on the macro flag picks between the other two.
 */
using System;
using System.Collections.Generic;

namespace ValmeVex.Utility
{
    public static class ExcelFileHelper
    {
        public const int NEW_EXCEL_VERSION = 12;

        public const string EXCEL_FileExtension = ".xls";
        public static int currentexcelversion;


        private static readonly List<string> excelfileextensions;

        static ExcelFileHelper()
        {
            excelfileextensions = new List<string>();
            excelfileextensions.Add(EXCEL_FileExtension);
            excelfileextensions.Add(".xlsx");
            excelfileextensions.Add(".xlsm");


            // Starts at 10, so ".xls" is expected until a caller sets 12 or higher.
            currentexcelversion = 10;
        }

        public static bool isExcelFile(string filename)
        {
            if (string.IsNullOrEmpty(filename))
                return false;

            bool found = false;
            excelfileextensions.ForEach(delegate(string extension)
                                            {
                                                // Case-insensitive suffix test, so "Book.XLSM"
                                                // counts as a spreadsheet file.
                                                if (filename.EndsWith(extension, true,System.Globalization.CultureInfo.CurrentCulture))
                                                    found = true;
                                            });
            return found;
        }

        /// <summary>
        /// For version 12 or above ".xlsm" is accepted when hasMacro is true, otherwise
        /// ".xlsx".
        /// </summary>
        public static bool isValidExtenionForCurrentExcel(string filename, bool hasMacro)
        {
            // Example: version 12 with hasMacro false requires ".xlsx"; version 10 requires ".xls"
            // whatever hasMacro is.
            if (currentexcelversion < NEW_EXCEL_VERSION)
                return filename.EndsWith(excelfileextensions[0], true,System.Globalization.CultureInfo.CurrentCulture);
            else
                return filename.EndsWith(excelfileextensions[hasMacro ? 2 : 1], true,
                                                 System.Globalization.CultureInfo.CurrentCulture);            
        }

        public static string GetFileExtension(bool hasMacro)
        {
            if (currentexcelversion < NEW_EXCEL_VERSION)
                return excelfileextensions[0];
            else
            {
                if (hasMacro)
                    return excelfileextensions[2];
                else
                {
                    return excelfileextensions[1];
                }

            }
        }
        public static string[] GetExcelFiles(string path)
        {
            List<string> allfiles = new List<string>();
            excelfileextensions.ForEach(delegate(string extension)
                                            {
                                                // On Windows a search pattern with a three-character
                                                // extension such as "*.xls" also matches ".xlsx" and
                                                // ".xlsm", so the EndsWith filter keeps each file
                                                // from being listed under two extensions.
                                                allfiles.AddRange(Array.FindAll(System.IO.Directory.GetFiles(path, "*" + extension),
                                                                                delegate(string file) { return file.EndsWith(extension, true, System.Globalization.CultureInfo.CurrentCulture); }));
                                            });
            return allfiles.ToArray();
        }

        public static string[] GetFiles(string path, List<string> searchpatterns)
        {
            List<string> allfiles = new List<string>();
            searchpatterns.ForEach(delegate(string pattern)
                                       {
                                           // There is no suffix filter here, so the same
                                           // three-character-extension matching applies and a file
                                           // can come back once for each pattern it matches.
                                           allfiles.AddRange(System.IO.Directory.GetFiles(path, "*" + pattern));
                                       });
            return allfiles.ToArray();
        }
    }
}
