/*
 * Opens Excel business intelligence reports for the active company of the host accounting
 * application, through the launch interfaces the host calls. LaunchForm runs prerequisite checks
 * (license, Excel registry entry, report already open) and loads the company's warehouse and cube
 * database names. It then rewrites one connection file per cube subject under the registry file
 * root, reads the cube database's last-processed time from Analysis Services, and passes
 * everything to ReportGeneration. A 25-row table of report path and process id, shared with
 * ReportGeneration, tracks open reports; IsFileOpen frees stale rows and may kill their processes.
 * Host launcher references live in static fields shared by every instance.
 */
namespace CalbeLor.BILauncher
{
    #region Using directives

    using System;
    using System.Collections;
    using System.Collections.Generic;
    using System.Diagnostics;
    using System.Runtime.InteropServices;
    using System.IO;
    using System.Windows.Forms;

    using Sage.Accounting;
    using Sage.Accounting.SystemManager;
    using Sage.Common.UI;
    using LorriNo;

    using Microsoft.AnalysisServices;
    using Microsoft.Office.Interop.Excel;

    #endregion

    #region Public Classes
    /// <summary>
    /// The class implements both the original and the second-generation launch interfaces, so the
    /// host can call either LaunchForm overload; the two-argument one forwards to the one-argument
    /// one.
    /// </summary>
    public class VBLauncher :
        sglaunch.ILaunch,
        sglaunch._ILaunch,
        sglaunch.ILaunch2,
        sglaunch._ILaunch2,
        IDisposable
    {   
        #region Private Fields
        /// <summary>
        /// Static, and released with Marshal.ReleaseComObject in Dispose whenever it is non-null;
        /// TerminateAll only drops the reference.
        /// </summary>
        private static object _vbLauncher;
        private bool disposed;
        /// <summary>
        /// Static, so SetLauncher on any instance replaces the launcher for all instances, and each
        /// new instance's constructor resets both fields to null.
        /// </summary>
        private static sglaunch.ILauncher _launcher;
        private static sglaunch.ILauncher2 _launcher2;
        private Hashtable _launchedForms = new Hashtable();
        /// <summary>
        /// Column 0 holds a report path, with an empty string marking a free row; column 1 holds
        /// the text of a process id that IsFileOpen parses. The same array is passed to
        /// ReportGeneration.
        /// </summary>
        private string[,] aOpenReportList = new string[25, 2]; 
        /// <summary>
        /// Replaced on every call to GetDataWarhouseDBNames and kept afterwards.
        /// </summary>
        private BISettings oBISettings;
        #endregion

        #region Constructors
        public VBLauncher()
        {
            // Creating a new instance discards a launcher set through an earlier instance until
            // SetLauncher is called again.
            VBLauncher._launcher = null;
            VBLauncher._launcher2 = null;
            // addReportList looks for rows equal to an empty string, so without this step no row
            // would count as free.
            this.iniReportList();
        }

        

        /// <summary>
        /// Finalizer.
        /// </summary>
        ~VBLauncher()
        {
            // With disposing false, the static launcher fields are left alone and only the COM
            // release step runs.
            Dispose(false);
        }
        #endregion

        #region IDisposable Members
        /// <summary>
        /// Dispose of the object and mark it as disposed.
        /// </summary>
        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        /// <summary>
        /// disposed is set after the first call, so repeat calls do nothing; the COM release sits
        /// outside the disposing check, so it also runs from the finalizer.
        /// </summary>
        void Dispose(bool disposing)
        {
            // Check to see if Dispose has already been called.
            if (!disposed)
            {
                // If disposing equals true, dispose all managed and unmanaged resources.
                if (disposing)
                {
                    _launcher = null;
                    _launcher2 = null;
                }

                if (_vbLauncher != null)
                    Marshal.ReleaseComObject(_vbLauncher);
            }
            disposed = true;
        }
        #endregion


        /// <summary>
        /// To check if the Report is Already open
        /// </summary>
        /// <param name="fileName"></param>
        /// <returns></returns>
        private bool IsFileOpen(string fileName)
        {
            
            bool bFileOpened = false;

            // Stops at the first row whose path equals fileName by ordinal comparison, so a path
            // with different case or form does not match, and the result comes from that row
            // alone.
            for (int jj = 0; jj < 25; jj++)
            {
                if (aOpenReportList[jj,0] == fileName)
                {

                    Process p = null;
                    try
                    {
                        // Any failure in this block is swallowed and p keeps its value at that
                        // point: null if parsing or GetProcessById threw (for example an empty id
                        // or an exited process), or the found process if only the moniker binding
                        // threw, which then counts as open.
                        int iPID = Int32.Parse(aOpenReportList[jj, 1]);

                        p = Process.GetProcessById(iPID);

                        // Binding the file moniker yields the workbook object so its Excel
                        // application can be inspected.
                        Workbook spreadsheet = (Workbook)Marshal.BindToMoniker(fileName);

                        // A process with no active workbook or an empty main window title is
                        // treated as a leftover: it is killed and p cleared so the row is freed
                        // below. If Kill throws, p stays set and the report counts as open.
                        if (spreadsheet.Application.ActiveWorkbook == null || p.MainWindowTitle == "")
                        {
                            try
                            {
                                
                                p.Kill();
                                p = null;
                            }
                            catch(Exception)
                            { }
                        }

                    }
                    catch (Exception)
                    { }

                    // On the not-open branch only the path column is cleared; the process id text
                    // stays in column 1.
                    if (p != null)
                    {
                        bFileOpened = true;
                        break;
                    }
                    else
                    {
                        aOpenReportList[jj, 0] = "";
                        bFileOpened = false;
                        break;
                    }
                        
                }

            }

            return bFileOpened;
        }

        #region Public Methods
        /// <summary>
        /// Formats the default connection template with cubeName as argument 0, loads the file or
        /// creates it with that content, then overwrites the Source, Catalog and CUBE entries and
        /// saves. Existing files therefore get their server and catalog rewritten on every call.
        /// </summary>
        public void UpdateConnectionFile(string fileName, string serverName,
            string categoryName, string cubeName
            )
        {
            string defaultContent = Settings.DefaultSettings.ConnectionSettings;
            string content = string.Format(defaultContent, cubeName);
            Settings.BasicSettingsFile settingsFile = new Settings.BasicSettingsFile();
            settingsFile.LoadOrCreate(fileName, content);
            settingsFile["Source"] = serverName;
            settingsFile["Catalog"] = categoryName;
            settingsFile["CUBE"] = cubeName;
            settingsFile.Save(fileName);
        }

        /// <summary>
        /// Returns a two-element array holding the warehouse name, then the cube database name, or
        /// null when LoadSettings returns false; LaunchForm treats null as missing reporting data.
        /// </summary>
        public string[] GetDataWarhouseDBNames(
            string companyName,
            string companyNumber)
        {
            string sDBName, sCubeDBName;
            string[] dbNames = null;

            oBISettings = new BISettings(companyName, companyNumber);
            if (oBISettings.LoadSettings())
            {
                sDBName = oBISettings.DataWarehouseName;
                sCubeDBName = oBISettings.CubeDatabaseName;

                dbNames = new string[] { sDBName, sCubeDBName };
            }
            return dbNames;
        }
        /// <summary>
        /// Called from the BI menu options to open an Excel report.
        /// </summary>
        /// <param name="strName"></param>
        /// <returns></returns>
        public object LaunchForm(ref string strName)
        {
            
            #region Form segregation logic
            
            // For example, strName "Sales" gives root\Reports\Business Intelligence\Sales.xls;
            // from the two-argument overload, "Sales, Param=42" gives a file named "Sales,
            // Param=42.xls".
            string strFilePath = Path.Combine(Sage.Accounting.Application.RootPath, "Reports", "Business Intelligence", strName + ".xls");
                                 
            //Check the prerequisites and whether the Excel report is already opened.
            if (PrerequisiteCheck(strFilePath) == false)
            {
                return null;
            }
            // Called before RegistrySetting.FileRoot is read below.
            RegistrySetting.Initialise();
            string strWinUser = Sage.Accounting.Application.ActiveUser.UserName;
            string strCompName = Sage.Accounting.Application.StaticActiveCompany.Name;
            string strCompNumber = Sage.Accounting.Application.StaticActiveCompany.Number.ToString();
            string sCompServerName = Sage.Accounting.Application.StaticActiveCompany.Server;
            string[] dbNames = GetDataWarhouseDBNames(strCompName, strCompNumber);

            if (dbNames == null)
            {
                MessageBox.Show("Reporting data does not exist. Contact your system administrator.", "Contoso 200 BI Launcher", MessageBoxButtons.OK, MessageBoxIcon.Hand);

                return null;
            }

            // Index 1, the cube database name, is the catalog for every connection file and the
            // database searched for in Analysis Services.
            string sADB = dbNames[1];
            string fileRoot = RegistrySetting.FileRoot;
            string connectionPath = System.IO.Path.Combine(fileRoot, "Connections");
            // The folder is created first so the connection files below have somewhere to be
            // written.
            if (!Directory.Exists(connectionPath))
            {
                Directory.CreateDirectory(connectionPath);
            }
            string file;
            // Each subject's connection file is named after its cube, and all point at the company
            // server and the same cube database. They are rewritten on every launch, before the
            // report file's existence is checked.
            file = System.IO.Path.Combine(connectionPath, "sales.con");
            UpdateConnectionFile(file, sCompServerName, sADB, "Sales");
            file = System.IO.Path.Combine(connectionPath, "Purchases.con");
            UpdateConnectionFile(file, sCompServerName, sADB, "Purchases");
            file = System.IO.Path.Combine(connectionPath, "Sales Aged Debt.con");
            UpdateConnectionFile(file, sCompServerName, sADB, "Sales Aged Debt");
            file = System.IO.Path.Combine(connectionPath, "Purchases Aged Credit.con");
            UpdateConnectionFile(file, sCompServerName, sADB, "Purchases Aged Credit");
            file = System.IO.Path.Combine(connectionPath, "Finance.con");
            UpdateConnectionFile(file, sCompServerName, sADB, "Finance");
            file = System.IO.Path.Combine(connectionPath, "Stock Movement.con");
            UpdateConnectionFile(file, sCompServerName, sADB, "Stock Movement");
            file = System.IO.Path.Combine(connectionPath, "SOP Invoice Credits.con");
            UpdateConnectionFile(file, sCompServerName, sADB, "SOP Invoice Credits");
            file = System.IO.Path.Combine(connectionPath, "POP Invoice Credits.con");
            UpdateConnectionFile(file, sCompServerName, sADB, "POP Invoice Credits");
            file = System.IO.Path.Combine(connectionPath, "Sales Order Book.con");
            UpdateConnectionFile(file, sCompServerName, sADB, "Sales Order Book");
            file = System.IO.Path.Combine(connectionPath, "Sales Despatches.con");
            UpdateConnectionFile(file, sCompServerName, sADB, "Sales Despatches");
            file = System.IO.Path.Combine(connectionPath, "Purchases Supply.con");
            UpdateConnectionFile(file, sCompServerName, sADB, "Purchases Supply");
            file = System.IO.Path.Combine(connectionPath, "Stock Levels.con");
            UpdateConnectionFile(file, sCompServerName, sADB, "Stock Levels");
            file = System.IO.Path.Combine(connectionPath, "Stock Discrepancies.con");
            UpdateConnectionFile(file, sCompServerName, sADB, "Stock Discrepancies");
            // This repeats the check made in PrerequisiteCheck; if it now reports the report open,
            // nothing more is done and null is returned.
            if (IsFileOpen(strFilePath) == false)
            {
                string[] dbLTime;

                // Element 0 is the last-processed time text and element 1 the database
                // description; both remain empty when the connection fails or the database is not
                // found.
                dbLTime = getAnalysisDBLastProcessTime(strCompName, sCompServerName, sADB);
                if (dbLTime[0] == "")
                {
                    // Frees any row holding this path before reporting the failure.
                    removeReportList(strFilePath);
                    MessageBox.Show("Failed to link to Database.", "Contoso BI Client", MessageBoxButtons.OK, MessageBoxIcon.Hand);
                    return null;
                }
                if (!File.Exists(strFilePath))
                {
                    string sDisplayMessage = String.Format("Unable to find report '{0}'. Please make sure that the file has not been renamed, moved or deleted.", strFilePath);

                    MessageBox.Show(sDisplayMessage, "Contoso 200 BI Launcher", MessageBoxButtons.OK, MessageBoxIcon.Hand);

                    return(null);
                }
                
                try
                {
                    // Only the constructor call matters here, since the object is not kept; any
                    // exception it throws is turned into a message box.
                    ReportGeneration objReport =new ReportGeneration(strFilePath, strCompName, dbLTime, aOpenReportList);
                }
                catch (Exception)
                {
                    string sDisplayMessage = String.Format("Unable to run report '{0}'.", strFilePath);

                    MessageBox.Show(sDisplayMessage, "Contoso 200 BI Launcher", MessageBoxButtons.OK, MessageBoxIcon.Hand);

                }
            }
            // Every path through this method returns null; outcomes reach the user only through
            // message boxes.
            return null;
            #endregion

        }
        /// <summary>
        /// retrun the last DB Build time
        /// </summary>
        /// <param name="sCompanyName"></param>
        /// <returns></returns>
        private string[] getAnalysisDBLastProcessTime(string sCompanyName, string server,  string sADB)
        {
            Server objserver;
            string sADBTime, sDescription;
            string[] slTime = new string[2];
            // Both slots start empty so that every early return yields the same empty pair.
            slTime[0] = ""; slTime[1] = "";
            try
            {
                // If the first Connect throws, one identical attempt follows; if that also throws,
                // the empty pair is returned without showing any message.
                try
                {
                    objserver = new Server();
                    string sServer = "Provider=MSOLAP; Data Source = " + server + ";Initial Catalog='" + sADB + "'";
                    objserver.Connect(sServer);
                }
                catch 
                {
                    try
                    {
                        objserver = new Server();

                        string sServer = "Provider=MSOLAP; Data Source = " + server + ";Initial Catalog='" + sADB + "'";
                        objserver.Connect(sServer);
                    }
                    catch 
                    {
                        return(slTime);
                    }
                }
                Microsoft.AnalysisServices.Database objdb = objserver.Databases.FindByName(sADB);
                // A missing cube database shows guidance and leaves the pair empty, so LaunchForm
                // then also shows its "Failed to link to Database" message.
                if (objdb == null)
                {
                    MessageBox.Show("You do not have any cubes for your ContosoBI reports. To build the cubes, from the Windows start menu, choose Programs > Contoso > Contoso 200 BI Admin > Contoso 200 BI Admin Utility.");
                }
                else
                {
                    sADBTime = objdb.LastProcessed.ToString("");
                    sDescription = objdb.Description;
                    slTime[0]=sADBTime;
                    slTime[1] = sDescription;
                }
            }
            catch (Exception ex)
            {
                // Other exceptions, such as from the database lookup, are shown, and the pair is
                // returned with whatever was filled so far.
                MessageBox.Show(ex.Message, "Contoso 200 BI", MessageBoxButtons.OK, MessageBoxIcon.Hand);
            }
            return(slTime);
        }

        public void SetApplication(ref object objApplication)
        {
        }

        /// <summary>
        /// Set the Launcher
        /// </summary>
        /// <param name="launcher"></param>
        public void SetLauncher(ref object objLauncher)
        {
            // The direct cast throws InvalidCastException if objLauncher lacks ILauncher, while
            // the as-cast leaves _launcher2 null when ILauncher2 is not supported.
            VBLauncher._launcher = (sglaunch.ILauncher)objLauncher; 
            VBLauncher._launcher2 = (objLauncher as sglaunch.ILauncher2); 
           
        }

        public void SetReportingApplication(ref object objApplication)
        {
        }

        public void TerminateAll()
        {
            // Dropping the reference without releasing it means a later Dispose will find null and
            // skip the COM release.
            VBLauncher._vbLauncher = null;
        }

        public void TerminateForm(ref string strName)
        {
            throw new Exception("The method or operation is not implemented.");
        }
        /// <summary>
        /// Call back method. it is called from Actvitaor Class.
        /// </summary>
        /// <param name="strName"></param>
        /// <returns></returns>
        public object get_GetForm(ref string strName)
        {
            throw new Exception("The method or operation is not implemented.");
        }
        /// <summary>
        /// Launch Method is called when menu option is clicked fromtop level.
        /// </summary>
        /// <param name="strName"></param>
        /// <param name="varParameters"></param>
        /// <returns></returns>
        public object LaunchForm(ref string strName, ref object varParameters)
        {
            // When the host passes IFormArguments whose ParameterType is None and which holds at
            // least one parameter, the first parameter is appended to the name. For example,
            // "Sales" with 42 becomes "Sales, Param=42", which then names the .xls file. Any other
            // argument falls through to the plain name.
            if (null != varParameters)
            {
                IFormArguments objFormArgs = varParameters as IFormArguments;

                if (objFormArgs != null && objFormArgs.ParameterType == eParameterType.None &&
                    (objFormArgs.Parameters != null && objFormArgs.Parameters.Count > 0))
                {

                    Object oKey = objFormArgs.Parameters;
                    // Convert.ToInt64 throws if the first parameter cannot be converted to a
                    // number.
                    long lKeyValue = Convert.ToInt64(objFormArgs.Parameters[0]);
                    string sFormAndKeyValue = strName + ", Param=" + lKeyValue.ToString();

                    return LaunchForm(ref sFormAndKeyValue);
                }
            }

            return LaunchForm(ref strName);
        }
        /// <summary>
        /// Initialise List, in which one entry is also assigned for current report
        /// </summary>
        private void iniReportList()
        {
            for (int jj = 0; jj < 25; jj++)
            {
                aOpenReportList[jj, 0] = "";
            }
        }
        /// <summary>
        /// Add Report name into the List which are opened. Current opened report is also added.
        /// After closing the report, it will be removed from the List.
        /// </summary>
        /// <param name="reportPath"></param>
        private void addReportList(String reportPath)
        {
            // Writes into the first free row and leaves column 1 unchanged; when all 25 rows are
            // taken, the path is not recorded.
            for (int jj = 0; jj < 25; jj++)
            {
                if (aOpenReportList[jj, 0] == "")
                {
                    aOpenReportList[jj, 0] = reportPath;
                    break;
                }

            }
        }
        /// <summary>
        /// Remove Report form List which is opened.
        /// Also remove the current Report.
        /// </summary>
        /// <param name="reportPath"></param>
        private void removeReportList(String reportPath)
        {
            for (int jj = 0; jj < 25; jj++)
            {
                // Clears only the first matching row, and only its path column.
                if (aOpenReportList[jj, 0] == reportPath)
                {
                    aOpenReportList[jj, 0] = "";
                    break;
                }

            }

        }
        #endregion Public Methods
        /// <summary>
        /// Any exception from the license check is shown to the user and becomes false;
        /// PrerequisiteCheck runs this check before any other.
        /// </summary>
        private bool CheckCyraliaLicense()
        {
            bool result = true;
            try
            {
                ValmeVex.License.License.CheckLicense();
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message, "Contoso 200 BI Launcher", MessageBoxButtons.OK, MessageBoxIcon.Hand);
                result = false;
            }

            return result;

        }
        #region Private Methods
        /// <summary>
        /// To check if Excel in the Client Machine installed or not.
        /// </summary>
        /// <returns></returns>
        private bool ExcelInstalled()
        {
            bool bResult = false;
            // Excel counts as installed when the default value of the CurVer subkey under
            // excel.application in the classes root is present and non-empty.
            string sVersion = GetInstalledExcelVersion();

            if (!string.IsNullOrEmpty(sVersion))
            {
                bResult = true;
            }
            return bResult;
        }
        /// <summary>
        /// Get Excel version by search" excel.application" key of Clientmachine Registry
        /// </summary>
        private string GetInstalledExcelVersion()
        {
            string sVersion = null;
            string excelName = "excel.application";
            string excelCurrentVersionKeyName = "CurVer";
            Microsoft.Win32.RegistryKey excelKey = null;

            try
            {
                // Errors opening or reading either key are traced and leave the result null; both
                // keys are closed in finally blocks whether or not reading succeeds.
                excelKey = Microsoft.Win32.Registry.ClassesRoot.OpenSubKey(excelName);
                if (excelKey != null)
                {
                    Microsoft.Win32.RegistryKey currentVersionKey = null;
                    try
                    {
                        currentVersionKey = excelKey.OpenSubKey(excelCurrentVersionKeyName);
                        // If CurVer is absent, currentVersionKey is null, so GetValue throws; the
                        // inner catch traces this and sVersion stays null.
                        sVersion = currentVersionKey.GetValue("") as string;
                    }
                    catch (Exception ex)
                    {
                        System.Diagnostics.Trace.WriteLine("Unable to retrive " + excelCurrentVersionKeyName + "of excel." + ex.Message);
                    }
                    finally
                    {
                        if (null != currentVersionKey)
                        {
                            currentVersionKey.Close();
                        }

                    }
                }
            }
            catch (Exception ex)
            {
                System.Diagnostics.Trace.WriteLine("Error retriving excel installation information" + ex.Message);
            }
            finally
            {
                if (null != excelKey)
                {
                    excelKey.Close();
                }
            }
            return sVersion;

        }

        /// <summary>
        /// Checks run in this order: license, Excel presence, then whether the report is already
        /// open. The first check that fails returns false, and the report-open case shows no
        /// message.
        /// </summary>
        private bool PrerequisiteCheck(string sReportName)
        {
            bool result = true;

                if (CheckCyraliaLicense() == false)
                {
                    return false;
                }

            if (ExcelInstalled() == false)
            {
                MessageBox.Show("Contoso BI requires Microsoft Excel to be installed, please install Excel, enable Contoso BI and try again.",
                        "Failed to detect Excel installation.", MessageBoxButtons.OK, MessageBoxIcon.Hand);
                return false;
            }

            // IsFileOpen uses Excel interop types, so a FileNotFoundException at this call is
            // reported as the interop assembly failing to load; any other exception is only traced
            // before returning false.
            try
            {
                if (IsFileOpen(sReportName) == true)
                {
                    // the sReportName is open and active
                    return false;
                }
            }
            catch (FileNotFoundException ex)
            {
                Trace.WriteLine("Unable to find Microsoft.Office.Interop.Excel.dll" + Environment.NewLine + ex.Message);
                MessageBox.Show("Contoso BI requires Microsoft.Office.Interop to be correctly installed, please install Excel, enable Contoso BI and try again.",
                    "Failed to detect required Excel assembly.", MessageBoxButtons.OK, MessageBoxIcon.Hand);
                return false;
            }
            catch (Exception ex)
            {
                Trace.WriteLine("Excel not installed correctly." + ex.Message);
                return false;
            }

            return result;
        }

        #endregion
    }
    #endregion
}
