/*
 * Wraps a SQL Server Reporting Services web service for the engine: it browses the catalog, checks
 * and publishes reports and data sources, reads a report's parameters and their valid values,
 * holds the user's chosen parameter values, and renders a report to HTML text or to an Excel or
 * MHTML file. Each instance registers itself in a static table, so static helpers can find the
 * instance currently bound to a given report path. Most service calls first run _onConnect, which
 * builds the proxy and a session header once and then carries forward the session id the server
 * returns. They then call CheckConnection, which tests the URL once and caches the answer.
 * Parameter metadata and chosen values belong to the current report path; they are dropped when
 * that path changes or when a value that other parameters depend on is set. Settings and values
 * can be saved to XML and restored from it.
 */
using System;
using System.IO;
using System.Text;
using System.Collections;

using IAEngine;
using IAEngine.IAUserSession;
using IAEngine.IAEngineEnum;
using IAEngine.IAEngineRx;
using AlteRo;
using IAServiceCore;

namespace AlteRo
{


    /// <summary>
    /// One instance talks to one report server URL and tracks one current report at a time.
    /// </summary>
    public class IASQLRS
    {
        /// <summary>
        /// Default server URL; assigning Url later also wipes the connection state through
        /// __reset_all.
        /// </summary>
        private string _toUrl = "http://localhost/ReportServer";
        /// <summary>
        /// Used both as the default folder for listings and as the separator when MakeDataSource
        /// splits a full path into parent and name.
        /// </summary>
        private const string Root = "/";

        /// <summary>
        /// Registry shared by all instances, keyed by each instance's GetHashCode; entries stay
        /// until Remove is called, and the static helpers search it by report path.
        /// </summary>
        private static Hashtable _sqlrs;
        /// <summary>
        /// _checked records that a connection test has run, and _willConnect holds its result; both
        /// are cleared when the URL changes.
        /// </summary>
        private bool _checked;
        private bool _willConnect;

        private RSLinking _rslink;

        private string _onReport;
        private string _query;

        private IACatalogManager _catalogManager;

        /// <summary>
        /// A non-null _onSession means _onConnect has already built the proxy; rsref keeps the last
        /// session id the server returned so a newly built header can reuse it.
        /// </summary>
        private SessionHeader _onSession;
        private ReportingService rsService;
        private string rsref;
        /// <summary>
        /// Same default that ResetToDefaults restores; sent as device info when rendering to Excel.
        /// </summary>
        private string _RemoveSpace = "0.125in";
        private string _YourRef = "";

        /// <summary>
        /// _Parameters is the server's metadata for _onReport, fetched lazily. _ParameterV maps
        /// parameter name to chosen string value. _LastParameterV is a copy of the values from the
        /// last successful Excel render or the last load, used as a fallback.
        /// </summary>
        private ReportParameter[] _Parameters;
        private Hashtable _ParameterV, _LastParameterV;

        private bool _OmitDocumentMap;
        private bool _OmitFormulas;

        //the values we need to store in the config file
        //and are sent as device info to the web service
        // to control rendering

        private string _Toggle;

        /// <summary>
        /// Every constructor chain ends here, so every instance is created with a registry entry
        /// and a link helper.
        /// </summary>
        public IASQLRS() // what we always do
        {
            // The registry is created lazily by the first instance constructed.
            if (_sqlrs == null)
            {
                _sqlrs = new Hashtable();
            }

            _rslink = new RSLinking();

            // Registering under the hash code lets Remove find this same entry later without a
            // separate key.
            _sqlrs[GetHashCode()] = this;
        }

        public IASQLRS(string _url) // when we have a url for the webservice
            : this() //with no args uses 'default'
        {
            // Goes through the property so the reset of connection state runs, even though nothing
            // is connected yet.
            this.Url = _url; // we need this to contact the webservice

        }

        public IASQLRS(string _url, string _rep) // with url and report
            : this(_url)
        {
            // The property setter clears cached parameters only when the name differs from the
            // current one.
            this.Report = _rep;
        }

        public IASQLRS(string _url, string _rep, string _qry) // with url and report and query
            : this(_url, _rep)
        {
            // Stored only; nothing else in this class reads it apart from the Query getter.
            _query = _qry;
        }

        /// <summary>
        /// Forces the next service call to rebuild the proxy and session and to re-test the
        /// connection. Cached parameter metadata is dropped, but chosen values in _ParameterV are
        /// kept.
        /// </summary>
        private void __reset_all() // CHANGING URLS ...
        {
            _checked = false;
            _willConnect = false;
            _onSession = null;
            _catalogManager = null;
            rsService = null;
            rsref = null;
            _Parameters = null;
        }
        // check we can connect to the web service
        // by listing the contents of it's root folder

        public bool CheckConnection(string aUrl)
        {
            // An empty URL fails without touching the network.
            if (aUrl == null || aUrl.Length == 0)
            {
                return false;
            }
            // The test lists the root folder; Directory builds its own catalog manager, and any
            // exception it raises counts as "cannot connect".
            _onConnect();

            try
            {
                if (Directory(null, null) == null) { return false; }
                else return true;
            }
            catch
            {
                return false;
            }
        }

        /// <summary>
        /// Only the first call per URL hits the server; later calls return the cached answer. A
        /// failure is cached as well, so a server that comes up later is only seen again after Url
        /// is reassigned.
        /// </summary>
        public bool CheckConnection()
        {
            if (!_checked)
            {
                _checked = true;
                return (_willConnect = CheckConnection(this.Url));
            }
            else
            {
                return _willConnect;
            }
        }

        //
        // check that a report exists
        //

        public bool ReportExists()
        {

            return this.ReportExists(_onReport);
        }

        /// <summary>
        /// Returns true only when the server reports the item as a Report; a folder, a data source,
        /// a missing path or any error all give false.
        /// </summary>
        public bool ReportExists(string _rep)
        {
            if(_rep == null || _rep.Length==0){return false;}

            _onConnect();

            if( !this.CheckConnection() ){return false;}

            try
            {

                if( rsService.GetItemType(_rep)==ItemTypeEnum.Report )
                {
                    return true;
                }
                else return false;
            }
            catch
            {
                return false;
            }

        }

        //
        // These are useful utility methods when we are trying to clean up
        // the registrations of sqlrs
        // which we do to view entity configurations on demand
        //

        public static void Remove(IASQLRS rs)
        {
            // Static form of Remove for callers that hold only a reference.
            rs.Remove();
        }

        /// <summary>
        /// Takes the instance out of the registry, so SetParameterValueInAny and
        /// ConvertCaptionToValue no longer see it. The object itself stays usable.
        /// </summary>
        public void Remove()
        {
            if (_sqlrs == null) return;

            _sqlrs.Remove(GetHashCode());
        }

        public string Url
        {
            get
            {
                return _toUrl;

            }
            set
            {
                _toUrl = value;
                this.__reset_all();
            }

        }

        public string Report
        {
            get { return _onReport; }
            // Assigning the same name keeps the cached metadata and values; a different name
            // discards both before the new name is stored.
            set
            {
                if (value != _onReport)
                {
                    this._Parameters = null;
                    this._ParameterV = this._LastParameterV = null;
                }
                _onReport = value;
            }

        }

        /// <summary>
        /// Unlike the Report setter, this keeps the chosen values in _ParameterV and clears only
        /// the metadata. It then has RSLinking re-key any links from the old path to the new one.
        /// It always returns true.
        /// </summary>
        public bool ChangeReportPath(string aPath)
        {
            string oldPath = _onReport;

            this._onReport = aPath;
            this._Parameters = null;

            RSLinking.ReHashPath(oldPath, aPath);

            return true;
        }

        public string Query
        {
            get { return _query; }
        }

        /// <summary>
        /// Returns an n-by-2 array of the folders and reports directly under a folder. Column 0 is
        /// the name prefixed with "+" for a folder or a space for a report, and column 1 is the
        /// item path from the server. For example, a folder Sales and a report Q1 give rows
        /// {"+Sales", path} and {" Q1", path}. Other item types are skipped.
        /// </summary>
        public string[,] Directory(string at, string aPattern)
        {
            // A null folder means the catalog root.
            string _path = (at == null) ? Root : at;

            // A fresh catalog manager is built on each call and replaces the field; the rsService
            // proxy used by the other calls is not changed.
            _catalogManager = new IACatalogManager();
            _catalogManager.Credentials = System.Net.CredentialCache.DefaultCredentials;
            _catalogManager.Connect(this.Url);

           
            CatalogItem[] _itms = null;

            
                _itms = _catalogManager.ListChildren(_path);
              
            // The first pass counts the matching items so the result array can be sized exactly
            // before the second pass fills it in the same order.
            int _count = 0;
            foreach (CatalogItem _cat in _itms)
            {
                if (_cat.Type == ItemTypeEnum.Folder ||
                        _cat.Type == ItemTypeEnum.Report)
                {
                    _count++;
                }
            }
            string[,] _res = new string[_count, 2];

            int _j = 0;
            foreach (CatalogItem _cat in _itms)
            {
                if (_cat.Type == ItemTypeEnum.Folder ||
                    _cat.Type == ItemTypeEnum.Report  )
                {
                    
                    _res[_j, 1] = _cat.Path;
                    string isFolder = (_cat.Type == ItemTypeEnum.Folder) ? "+" : " ";
                    _res[_j, 0] = isFolder + _cat.Name;
                    _j++;
                }
            }
            return _res;

        }

        /// <summary>
        /// Same two-pass shape as Directory, but it keeps folders and data sources instead of
        /// reports, for choosing a shared data source.
        /// </summary>
        public string[,] DirectoryOfSources(string at, string aPattern)
        {
            string _path = (at == null) ? Root : at;

            _catalogManager = new IACatalogManager();
            _catalogManager.Credentials = System.Net.CredentialCache.DefaultCredentials;
            _catalogManager.Connect(this.Url);

            CatalogItem[] _itms = null;
            _itms = _catalogManager.ListChildren(_path);

            int _count = 0;
            foreach (CatalogItem _cat in _itms)
            {
                if (_cat.Type == ItemTypeEnum.Folder ||
                        _cat.Type == ItemTypeEnum.DataSource )
                {
                    _count++;
                }
            }
            string[,] _res = new string[_count, 2];

            int _j = 0;
            foreach (CatalogItem _cat in _itms)
            {
                if (_cat.Type == ItemTypeEnum.Folder ||
                    _cat.Type == ItemTypeEnum.DataSource )
                {

                    _res[_j, 1] = _cat.Path;
                    string isFolder = (_cat.Type == ItemTypeEnum.Folder) ? "+" : " ";
                    _res[_j, 0] = isFolder + _cat.Name;
                    _j++;
                }
            }
            return _res;

        }

        /// <summary>
        /// Runs its body only when no session header exists. It connects with the process's default
        /// Windows credentials, takes the service proxy from the catalog manager, and attaches a
        /// session header so later calls share one server session.
        /// </summary>
        private void _onConnect()
        {
            if (_onSession == null)
            {
                _catalogManager = new IACatalogManager();
                _catalogManager.Credentials = System.Net.CredentialCache.DefaultCredentials;
                _catalogManager.Connect(this.Url);

                this.rsService = _catalogManager.rs;

                _onSession = new SessionHeader();

                // When a session id from earlier is known, it is placed on the new header so the
                // server continues that session.
                if (rsref != null && rsref.Length > 0)
                {
                    _onSession.SessionId = rsref;
                }

                rsService.SessionHeaderValue = _onSession;
            }
        }

        //
        // Public web service interface
        //

        public string[] Publish(string path, string reportName, byte[] report, string desc)
        {
            // Uploads a report definition with a Description property and overwrite set to true.
            // It returns the messages of any warnings, or null when there were none or the server
            // cannot be reached. Exceptions from CreateReport reach the caller.
            this._onConnect();

            if (!this.CheckConnection()) return null;

            Property _prp = new Property();
            _prp.Name = "Description";
            _prp.Value = desc;
            Warning[] res;
            // Arguments are name, parent folder, overwrite flag, definition bytes and properties.
            res = rsService.CreateReport(reportName, path, true, report, new Property[] { _prp });

            if (res != null && res.Length > 0)
            {
                string[] resMsg = new string[res.Length];
                for (int i = 0; i < res.Length; i++)
                    resMsg[i] = res[i].Message;
                return resMsg;
            }

            return null;

        }
        //
        // MakeDataSource
        //
        public bool MakeDataSource(string name, string parent, string connectString) // sql server
        {
            // Creates or overwrites a SQL data source that uses integrated credentials. It returns
            // false when the server cannot be reached or the create call throws.
            this._onConnect();
            if (!this.CheckConnection()) return false;

            // With no parent given, the name is split at its last slash. "/Shared/Sales" gives
            // parent "/Shared" and name "Sales". "/Sales" gives parent "/" (too short to trim) and
            // name "Sales". "Sales" with no slash gives parent "/".
            if (parent == null)
            {
                int x;
                if ((x = name.LastIndexOf(Root)) > -1)
                {
                    parent = name.Substring(0, x + 1);
                    if (parent.Length > 1)
                    {
                        parent = parent.TrimEnd(new char[] { '/' });
                    }
                    name = name.Substring(x + 1);
                }
                else parent = Root;
            }

            // Integrated retrieval with no prompt and no stored Windows credentials means the
            // server connects as the user running the report.
            DataSourceDefinition aDS = new DataSourceDefinition();

            aDS.CredentialRetrieval = CredentialRetrievalEnum.Integrated;
            aDS.ConnectString = connectString;
            aDS.Enabled = true; aDS.EnabledSpecified = true;
            aDS.Extension = "SQL";
            aDS.ImpersonateUserSpecified = false;
            aDS.Prompt = null;
            aDS.WindowsCredentials = false;

            try
            {                
                rsService.CreateDataSource(name, parent, true, aDS, null);
            }
            catch
            {
                return false;
            }

            return true;
        }

        /// <summary>
        /// Lists the names of the server's rendering extensions. It returns an empty array when the
        /// server cannot be reached, but null after a SOAP failure, which is reported without
        /// rethrowing.
        /// </summary>
        public string[] ExtensionsAvailable()
        {
            this._onConnect();
            if (!this.CheckConnection()) return new string[0];

            string[] _exts = null;
            try
            {
                Extension[] rsexts = rsService.ListExtensions(ExtensionTypeEnum.Render);

                _exts = new string[rsexts.Length];
                for (int i = 0; i < rsexts.Length; i++)
                {
                    _exts[i] = rsexts[i].Name;
                }

                // After each successful call the server's current session id is copied into the
                // header and rsref, so later calls and later headers stay on the same session.
                _onSession.SessionId = rsService.SessionHeaderValue.SessionId;
                rsref = _onSession.SessionId;
            }
            catch (System.Web.Services.Protocols.SoapException ex)
            {
                IAReport.__e(ex, this, IAExceptionCodes.IA_TXT_EX_RS1, "IASQLRS - Get available extensions",
                    "Soap Exception", false);
            }

            return _exts;

        }

        /// <summary>
        /// Always fetches fresh metadata without touching _Parameters or _onReport. It returns each
        /// parameter name prefixed with "+" when some other parameter lists it as a dependency,
        /// else a space. For example, if City depends on Region, the result is "+Region", " City".
        /// It returns null after a SOAP failure.
        /// </summary>
        public string[] web_ParametersFor(string aPath)
        {
            this._onConnect();
            if (!this.CheckConnection()) return new string[0];

            string[] names = null;

            ReportParameter[] _parameters = null;
            try
            {
                // Passing the current chosen values with forRendering true lets the server
                // evaluate dependent valid-value lists and defaults against what the user has
                // already picked.
                _parameters = rsService.GetReportParameters(aPath, null, true, _parameterValuesForGet(), null);
                _onSession.SessionId = rsService.SessionHeaderValue.SessionId;
                rsref = _onSession.SessionId;
            }
            catch (System.Web.Services.Protocols.SoapException ex)
            {
                IAReport.__e(ex, this, IAExceptionCodes.IA_TXT_EX_RS1, "IASQLRS - Get parameters for report",
                    "Soap Exception", false);

            }
            if (_parameters != null)
            {
                names = new string[_parameters.Length];

                for (int i = 0; i < _parameters.Length; i++)
                {
                    string[] dps = null;
                    bool onwhich = false;
                    // Each parameter is compared against every other one, so the cost grows with
                    // the square of the parameter count.
                    for (int j = 0; j < _parameters.Length; j++)
                    {
                        if (j != i)
                        {
                            if ((dps = _parameters[j].Dependencies) != null)
                            {
                                foreach (string d in dps)
                                {
                                    if (d == _parameters[i].Name) { onwhich = true; break; }
                                }
                            }
                        }
                    }

                    names[i] = (onwhich) ? "+" : " ";
                    names[i] += _parameters[i].Name;
                }
            }
            return names;
        }

        /// <summary>
        /// Lists the parameters of the current report, using the cache when it is filled.
        /// </summary>
        public string[] ParametersForReport()
        {
            return this.ParametersFor(this.Report);
        }

        /// <summary>
        /// Converts the chosen values into the service's array form, or returns null when none are
        /// set. The order follows Hashtable enumeration, not the report's parameter order.
        /// </summary>
        private ParameterValue[] _parameterValuesForGet()
        {
            if (_ParameterV == null) return null;

            ArrayList _parms = new ArrayList();
            foreach (DictionaryEntry _de in _ParameterV)
            {
                ParameterValue _pvp = new ParameterValue();
                _pvp.Name = (string)_de.Key;
                _pvp.Value = (string)_de.Value;
                _parms.Add(_pvp);
            }



            return (ParameterValue[])_parms.ToArray(typeof(ParameterValue));

        }

        /// <summary>
        /// Returns the parameter names for a report and caches their metadata. Moving to a
        /// different path drops both the metadata and the chosen values first. An unreachable
        /// server, or a fetch that fails, yields an empty array.
        /// </summary>
        public string[] ParametersFor(string aPath)
        {
            this._onConnect();
            if (!this.CheckConnection()) return new string[0];

            string[] names = null;

            // Comparing with the last path used decides whether the cache still applies.
            if (_onReport != aPath)
            {
                this._Parameters = null;
                this._ParameterV = this._LastParameterV = null;
            }
            //
            // check we've got the info for this report
            //
            if (_Parameters == null)
            {
                try
                {
                   _Parameters = rsService.GetReportParameters(aPath, null, true, _parameterValuesForGet(), null);
                    _onSession.SessionId = rsService.SessionHeaderValue.SessionId;
                    rsref = _onSession.SessionId;
                }
                catch (System.Web.Services.Protocols.SoapException ex)
                {
                    IAReport.__e(ex, this, IAExceptionCodes.IA_TXT_EX_RS1, "IASQLRS - Get parameters for report",
                        "Soap Exception", false);

                }
            }
            // The path becomes current even when the fetch failed, so the next call with this path
            // retries only because _Parameters is still null.
            _onReport = aPath;
            // If fetching parameters failed, _Parameters is still null here and no names are returned.
            if (_Parameters == null) return new string[0];
            names = new string[_Parameters.Length];
           

            for (int i = 0; i < _Parameters.Length; i++)
            {
                names[i] = _Parameters[i].Name;
            }
            return names;
        }
        //
        //
        // use GetReportParameters to extract values
        //
        public int web_ParameterValuesFor(string aPath, string aParam, out string prompt, out string[] values, out string[] captions)
        {
            // Returns the index within the valid values of the parameter's current chosen value,
            // or 0 when nothing matches. Valid values A, B, C with current value "B" return 1. It
            // refetches metadata each time and does not run CheckConnection first. Out values stay
            // null when the parameter is not found.
            values = null;
            captions = null;
            prompt = null;
            int _initial = 0;

            this._onConnect();

            try
            {
                ReportParameter[] _parameters = rsService.GetReportParameters(aPath, null, true, _parameterValuesForGet(), null);
                _onSession.SessionId = rsService.SessionHeaderValue.SessionId;
                rsref = _onSession.SessionId;

                if (_parameters != null)
                {
                    string _currentVal = null;
                    if (_ParameterV != null)
                    {
                        // The value the user already chose, used to pick the initial index and,
                        // for free-entry parameters, as the single offered value.
                        _currentVal = (string)_ParameterV[aParam];
                    }

                    for (int i = 0; i < _parameters.Length; i++)
                    {
                        if (_parameters[i].Name == aParam)
                        {
                            if (_parameters[i].ValidValues != null)
                            {
                                int _len = _parameters[i].ValidValues.Length;
                                values = new string[_len];
                                captions = new string[_len];
                                for (int j = 0; j < _len; j++)
                                {
                                    captions[j] = _parameters[i].ValidValues[j].Label;
                                    values[j] = _parameters[i].ValidValues[j].Value;
                                    // If the same value appears twice, the later index wins
                                    // because the loop does not stop at a match.
                                    if (_currentVal == values[j])
                                    {
                                        _initial = j;
                                    }
                                }
                            }
                            else if (_parameters[i].PromptUser && _parameters[i].PromptUserSpecified)
                            {
                                // A parameter with no list but a user prompt returns its prompt
                                // text. When a value is already chosen, that value is also
                                // returned as a one-entry list.
                                if (_parameters[i].Prompt != null)
                                {
                                    prompt = _parameters[i].Prompt;
                                }
                                else
                                {
                                    prompt = null;
                                }
                                // shouldn't be many of these, and in any case
                                // have put this in to try and help IIP LV update
                                // by some kind of 'feedback' for the moving cursor effect
                                if (_currentVal != null) // sod the detail, we have a current value
                                {
                                    values = new string[1];
                                    captions = new string[1];
                                    values[0] = captions[0] = _currentVal;
                                }
                            }
                            // Only the first parameter with the requested name is examined.
                            break;
                        }
                    }
                }
            }
            catch (System.Web.Services.Protocols.SoapException ex)
            {
                IAReport.__e(ex, this, IAExceptionCodes.IA_TXT_EX_RS1, "IASQLRS - Get parameters for report",
                    "Soap Exception", false);
            }

            return _initial;
        }
        //
        // Get the caption for a thing we have a value for (inverse)
        //
        public string ParameterCaptionForValue(string aPath, string aParam, string aValue)
        {
            // Reloads metadata when it belongs to another report or is missing, then maps a value
            // to its label. When no valid value matches, the value itself is returned, so
            // free-entry parameters pass through unchanged.
            if (_onReport != aPath || _Parameters == null) { ParametersFor(aPath); }

            foreach (ReportParameter _parm in _Parameters)
            {
                if (_parm.Name == aParam )
                {
                    if (_parm.ValidValues != null)
                    {
                        for (int j = 0; j < _parm.ValidValues.Length; j++)
                        {
                            if (_parm.ValidValues[j].Value == aValue)
                            {
                                return _parm.ValidValues[j].Label;
                                
                            }
                        }
                    }
                }
            }
            return aValue;
        }
        //
        // Get the Value for a thing we have a caption for
        //
        public string ParameterValueForCaption(string aPath, string aParam, string aCaption)
        {
            // Inverse of ParameterCaptionForValue: the first valid value whose label equals the
            // caption gives its value, and otherwise the caption is returned unchanged.
            if (_onReport != aPath || _Parameters == null) { ParametersFor(aPath); }

            foreach (ReportParameter _parm in _Parameters)
            {
                if (_parm.Name == aParam )
                {
                    if (_parm.ValidValues != null)
                    {
                        for (int j = 0; j < _parm.ValidValues.Length; j++)
                        {
                            if (_parm.ValidValues[j].Label == aCaption)
                            {
                                return _parm.ValidValues[j].Value;
                                
                            }
                        }
                    }
                }
            }
            return aCaption;
        }

        /// <summary>
        /// Searches the registry for an instance currently on this report and lets it translate the
        /// caption. With several such instances, Hashtable order decides which one answers. With
        /// none, the caption comes back unchanged.
        /// </summary>
        public static string ConvertCaptionToValue(string aPath, string aParam, string aCaption)
        {
            // :| our RS instance only remembers captions for the report it was
            // last used for ...
            if (_sqlrs == null) return aCaption;

            foreach (DictionaryEntry _de in _sqlrs)
            {
                IASQLRS _rs = (IASQLRS)_de.Value;
                if (_rs.Report == aPath) return _rs.ParameterValueForCaption(aPath, aParam, aCaption);
            }
            return aCaption;
        }

        //
        // Public properties
        //
        public string[,] ParameterValuesFor(string aParam)
        {
            // Current-report shortcut that discards the prompt and type outputs.
            string j; string k;
            return ParameterValuesFor(this.Report, aParam, out j, out k);

        }

        /// <summary>
        /// Returns a 2-by-n array with labels in row 0 and values in row 1; note this is the
        /// reverse orientation of Directory's result. For example, 3 valid values give a [2,3]
        /// array. It returns null for a parameter without a list, in which case the prompt and type
        /// are filled when the parameter prompts the user.
        /// </summary>
        public string[,] ParameterValuesFor(string aPath, string aParam,
                                                out string aPrompt, out string ofType)
        {
            string[,] _values = null;
            aPrompt = ofType = null;

            if (_onReport != aPath || _Parameters == null) { ParametersFor(aPath); }

            for (int i = 0; i < _Parameters.Length; i++)
            {
                if (_Parameters[i].Name == aParam)
                {
                    if (_Parameters[i].ValidValues != null)
                    {
                        {
                            _values = new string[2, _Parameters[i].ValidValues.Length];

                            for (int j = 0; j < _Parameters[i].ValidValues.Length; j++)
                            {
                                _values[0, j] = _Parameters[i].ValidValues[j].Label;
                                _values[1, j] = _Parameters[i].ValidValues[j].Value;
                            }
                        }
                    }
                    //
                    // set somewhere accessible a prompt for the user if there is one ...
                    //
                    else if (_Parameters[i].PromptUser && _Parameters[i].PromptUserSpecified)
                    {
                        if (_Parameters[i].Prompt != null)
                        {
                            aPrompt = _Parameters[i].Prompt;
                        }
                        else
                        {
                            aPrompt = null;
                        }
                        // The type is the name of the service's parameter type enum member.
                        ofType = (_Parameters[i].Type).ToString();
                    }
                    break;
                }
            }
            return _values;
        }
        //
        // linker methods
        //
        public RSLinking CreateLinkToParameter(string aCatName, string aCubeName,
                                string aDimName, string rsPath, string aParamName)
        {
            // creates a new linker
            return RSLinking.CreateLinkToRS(aCatName, aCubeName, aDimName, rsPath, aParamName);
        }

        /// <summary>
        /// The link turns an engine member into a parameter value and applies it to the link's own
        /// report path, which may differ from this.Report. A null result leaves the values
        /// untouched.
        /// </summary>
        public void SetParameterValueFromMember(RSLinking alinker, IAEngine.IAUserSession.IAMember aMember)
        {
            string _aValue;
            if ((_aValue = alinker.ResolveToParameter(aMember)) != null)
            {
                this.SetParameterValueFor(alinker.Path, alinker.ParameterName, _aValue);
            }

        }

        /// <summary>
        /// Resolves the value without storing it.
        /// </summary>
        public string GetParameterValueFromMember(RSLinking alinker, IAEngine.IAUserSession.IAMember aMember)
        {
            return alinker.ResolveToParameter(aMember);
        }

        public void SetParameterValueFor(string aParam, string aValue)
        {
            // Applies to the current report path.
            SetParameterValueFor(Report, aParam, aValue);
        }

        /// <summary>
        /// Sets the value on every registered instance bound to the path; this differs from
        /// ConvertCaptionToValue, which uses only the first instance it finds.
        /// </summary>
        internal static void SetParameterValueInAny(string aPath, string aParam, string aValue)
        {
            if (_sqlrs == null) return;
            foreach (DictionaryEntry _de in _sqlrs)
            {
                IASQLRS _rs = (IASQLRS)_de.Value;
                if (_rs.Report == aPath) _rs.SetParameterValueFor(aPath, aParam, aValue);
            }

        }


        /// <summary>
        /// When a registered link for this catalog, cube, dimension and parameter says its values
        /// arrive as captions, the caption is first turned into a value through the static lookup,
        /// which may use another instance's metadata.
        /// </summary>
        public void SetParameterValueFor(string aCat, string aCube, string aDim,
                    string aPath, string aParam, string aValue)
        {
            RSLinking rslnk = RSLinking.FindLinkToRS(aCat, aCube, aDim, aPath, aParam);
            if(rslnk != null )
            {
                aValue = (rslnk.ConvertFromCaption)?
                    ConvertCaptionToValue(aPath, aParam, aValue) : aValue;
            }
            SetParameterValueFor(aPath, aParam, aValue);

        }

        /// <summary>
        /// Stores one chosen value, switching report first when needed, which drops all earlier
        /// values. Every parameter that lists aParam as a dependency then loses its stored value,
        /// and the metadata is cleared so the next read refetches valid values based on the new
        /// choice.
        /// </summary>
        public void SetParameterValueFor(string aPath, string aParam, string aValue)
        {
            if (_onReport != aPath)
            {
                this._ParameterV = this._LastParameterV = null;
                this._Parameters = null;
            }
            if (_ParameterV == null)
            {
                _ParameterV = new Hashtable();
            }
            _onReport = aPath;

            // The value is stored before any metadata fetch, so a fetch triggered below already
            // sends it to the server.
            _ParameterV[aParam] = aValue;

            if (_Parameters == null)
            {
                ParametersFor(aPath);
            }

            // foreach keeps walking the array it started with even after the field is set to null,
            // so every direct dependent is handled. A parameter that depends only on a dependent
            // keeps its value.
            foreach (ReportParameter _parm in _Parameters)
            {
                string[] deps = null;
                if ((deps = _parm.Dependencies) != null)
                {
                    foreach (string d in deps)
                    {
                        if (d == aParam)
                        {
                            // For example, if City depends on Region, setting Region to West
                            // removes any City value and forces a refetch so City's list is the
                            // one for West.
                            _Parameters = null;
                            if (_ParameterV.Contains(_parm.Name))
                            {
                                _ParameterV.Remove(_parm.Name);
                            }
                        }
                    }
                }
            }
        }


        /// <summary>
        /// Returns the names of parameters that list aParam among their dependencies, or null (not
        /// an empty array) when there are none.
        /// </summary>
        public string[] DependentParamsFor(string aPath, string aParam)
        {
            if (_onReport != aPath || _Parameters == null)
            {
                ParametersFor(aPath);
            }

            ArrayList _dpps = new ArrayList();
            foreach (ReportParameter _parm in _Parameters)
            {
                string[] deps = null;
                if ((deps = _parm.Dependencies) != null)
                {
                    foreach (string d in deps)
                    {
                        if (d == aParam)
                        {
                            _dpps.Add(_parm.Name);
                        }
                    }
                }
            }

            return (_dpps.Count > 0) ? (string[])_dpps.ToArray(typeof(string)) : null;
        }

        /// <summary>
        /// Returns the live table itself, so changes made by the caller affect later renders and
        /// saves.
        /// </summary>
        public System.Collections.Hashtable CurrentParameters()
        {
            return this._ParameterV;
        }

        /// <summary>
        /// Builds log text such as "Params: Region:West::Year:2020::", or a fixed message when no
        /// values are set.
        /// </summary>
        private string _paramVString()
        {
            if (_ParameterV != null)
            {
                StringBuilder _sb = new StringBuilder("Params: ");
                foreach (DictionaryEntry _de in _ParameterV)
                {
                    _sb.Append((string)_de.Key);
                    _sb.Append(":");
                    _sb.Append(Convert.ToString(_de.Value));
                    _sb.Append("::");
                }
                return _sb.ToString();
            }
            else
            {
                return "No current parameter values";
            }

        }
        /// <summary>
        /// Builds a new table with the same string pairs, so later edits to _ParameterV do not
        /// change the saved snapshot.
        /// </summary>
        private Hashtable _CloneHashTable(Hashtable h)
        {
            if (h == null) return null;

            Hashtable _h = new Hashtable();
            foreach (DictionaryEntry _de in h)
            {
                _h[(string)_de.Key] = (string)_de.Value;
            }
            return _h;
        }
        /// <summary>
        /// Completes and packs the values for a render. Each parameter with no chosen value takes
        /// its first default when that default is one of its valid values, and otherwise its first
        /// valid value. Parameters without a list are left out so the server applies its own
        /// default. The filled values are written into _ParameterV, so they persist and are saved.
        /// </summary>
        private ParameterValue[] _paramsForRender(string aPath)
        {

            if (_onReport != aPath || _Parameters == null) { ParametersFor(aPath); }

            // rendering is subtely different to preview.
            // and possibly there is a bug in there which means
            // that though we are free to not supply params which have a default value somewhere
            // within the rssp and haven't got one, then we *are* expected to supply
            // params which have a default value but are not set by a set parameters call (why ???)
            //
            if (_onReport == aPath && _Parameters != null)
            {
                foreach (ReportParameter _parm in _Parameters)
                {
                    if (_ParameterV == null)
                    {
                        _ParameterV = new Hashtable();
                    }

                    string _nam = _parm.Name;

                    if (!_ParameterV.Contains(_nam))
                    {
                        if (_parm.ValidValues != null)
                        {
                            string[] dflts = _parm.DefaultValues;
                            if (dflts != null && dflts.Length > 0)
                            {
                                foreach (ValidValue _val in _parm.ValidValues)
                                {
                                    if (_val.Value == dflts[0])
                                    {
                                        // For example, if Year has valid values 2019 and 2020 and
                                        // default 2020, it gets 2020; with default 2018 it is not
                                        // matched here and falls to 2019 below.
                                        _ParameterV[_nam] = dflts[0];
                                        break;
                                    }
                                }
                            }
                        }
                        if (!_ParameterV.Contains(_nam))
                        {
                            if (_parm.ValidValues != null && _parm.ValidValues.Length > 0)
                            {
                                _ParameterV[_nam] = _parm.ValidValues[0].Value;// first available ...
                            }
                        }
                    }
                }
            }
            //
            // we have all our values for all our params, now pack them up for the
            // requirements of the afore mentioned web service call Render
            //
            if (_onReport == aPath && _ParameterV != null)
            {
                // Every stored pair is sent, including names that are not in the current metadata.
                ParameterValue[] _params = new ParameterValue[_ParameterV.Count];
                int i = 0;
                foreach (DictionaryEntry _de in _ParameterV)
                {
                    ParameterValue _p = new ParameterValue();
                    _p.Name = (string)_de.Key;
                    _p.Value = Convert.ToString(_de.Value);
                    _params[i++] = _p;
                }
                return _params;
            }
            else return null;

        }
        //
        // PIA implementation requirements
        //
        //

        /// <summary>
        /// <example title="Cost_Centre_by_Part_Range">
        /// <a name="OmitDocumentMap" type="bool">false</a>
        /// <a name="OmitFormulas" type="bool">false</a>
        /// <a name="RemoveSpace" type="path">0.125in</a>
        /// </example>
        /// </summary>
        public bool OmitDocumentMap
        {
            // OmitDocumentMap, OmitFormulas and RemoveSpace only take effect through
            // _devInfoForXLRender and are saved with the instance.
            set { _OmitDocumentMap = value; }
            get { return _OmitDocumentMap; }
        }


        public bool OmitFormulas
        {
            set { _OmitFormulas = value; }
            get { return _OmitFormulas; }
        }

        public string RemoveSpace
        {
            set { _RemoveSpace = value; }
            get { return _RemoveSpace; }
        }

        /// <summary>
        /// Restores the three Excel device settings to the values the fields start with.
        /// </summary>
        public void ResetToDefaults()
        {
            OmitDocumentMap = false;
            OmitFormulas = false;
            RemoveSpace = "0.125in";
        }

        /// <summary>
        /// Produces text such as
        /// "&lt;DeviceInfo&gt;&lt;OmitDocumentMap&gt;False&lt;/OmitDocumentMap&gt;&lt;OmitFormulas&gt;False&lt;/OmitFormulas&gt;&lt;RemoveSpace&gt;0.125in&lt;/RemoveSpace&gt;&lt;/DeviceInfo&gt;";
        /// Convert.ToString gives "True" or "False" for the flags.
        /// </summary>
        private string _devInfoForXLRender()
        {
            StringBuilder _devinfo = new StringBuilder();
            _devinfo.Append("<DeviceInfo>");
            _devinfo.Append("<OmitDocumentMap>");
            _devinfo.Append(Convert.ToString(OmitDocumentMap));
            _devinfo.Append("</OmitDocumentMap>");
            _devinfo.Append("<OmitFormulas>");
            _devinfo.Append(Convert.ToString(OmitFormulas));
            _devinfo.Append("</OmitFormulas>");
            _devinfo.Append("<RemoveSpace>");
            _devinfo.Append(RemoveSpace);
            _devinfo.Append("</RemoveSpace>");
            _devinfo.Append("</DeviceInfo>");

            return _devinfo.ToString();
        }


        /// <summary>
        /// Renders the report as HTML 4.0 without device info and returns it as text. It returns
        /// null when the server cannot be reached. Exceptions from Render reach the caller.
        /// </summary>
        public string RenderAsHTML(string aPath, string showHideToggle)
        {
            this._onConnect();
            if (!this.CheckConnection()) return null;

            ParameterValue[] _ptsreturned;
            Warning[] _warn;
            string[] _streams;
            string _contentType, _extension;

            byte[] _bytes = rsService.Render(aPath, "HTML4.0",
                          null, null,
                           _paramsForRender(aPath),
                            null,
                             showHideToggle,
                          out _contentType, out _extension,
                          out _ptsreturned, out _warn, out _streams);
            // The rendered path becomes current, and the session id is carried forward as after
            // other calls.
            this._onReport = aPath;

            _onSession.SessionId = rsService.SessionHeaderValue.SessionId;
            rsref = _onSession.SessionId;

            // The bytes go through a uniquely named temporary file and are read back with a
            // StreamReader, which decodes them by any byte-order mark and otherwise as UTF-8.
            string _rand = IAService.FindTemp();
            _rand = Path.Combine(_rand, "RS" + Guid.NewGuid().ToString() + ".html");

            FileStream _strm = new FileStream(_rand, FileMode.Create);
            BinaryWriter _bw = new BinaryWriter(_strm);

            _bw.Write(_bytes, 0, _bytes.Length);
            _bw.Close();
            _strm.Close();

            StreamReader _newsr = new StreamReader(_rand);
            string _htmlStr = _newsr.ReadToEnd();
            _newsr.Close();
            return _htmlStr;
        }



        /// <summary>
        /// Supplies the show/hide toggle for the render overloads that take no toggle argument.
        /// </summary>
        public string Toggle
        {
            get { return _Toggle; }
            set { _Toggle = value; }
        }

        /// <summary>
        /// Passed to RSParse when the Excel output file is written.
        /// </summary>
        public string YourRef
        {
            set { _YourRef = value; }
            get { return _YourRef; }
        }

        /// <summary>
        /// Current-report render that discards the hyperlink list.
        /// </summary>
        public string RenderAsXL(out string _error)
        {
            ArrayList _dummy = null;
            return RenderAsXL(out _dummy, out _error);
        }

        public string RenderAsXL(out ArrayList _hlinks, out string _error)
        {
            return RenderAsXL(Report, Toggle, out _hlinks, out _error);
        }

        /// <summary>
        /// Renders a report named in a link. "+" in the name becomes a space, and the parameter
        /// text is split on ";" into name=value pairs. For example, "Region=West;Year=2020" sets
        /// two values, while "Note=a=b" splits into three parts and is skipped. Each value goes
        /// through SetParameterValueFor, so the first one may clear values left from another
        /// report.
        /// </summary>
        public string RenderLinkAsXL(string aReportName, string aParams,
                                    out ArrayList _hlinks, out string _error)
        {
            string _reportName = aReportName.Replace("+", " ");

            //
            // get parameters and values, and store them
            // async call to server to get enough info to verify those parameters
            // are in fact fields - could be the wrong report.
            //
            if (aParams != null)
            {
                string[] _allparams = aParams.Split(new char[] { ';' });

                foreach (string _prm in _allparams)
                {
                    string[] _nameval = _prm.Split(new char[] { '=' });
                    if (_nameval.Length == 2)
                    {
                        SetParameterValueFor(_reportName, _nameval[0], _nameval[1]);
                    }
                }
            }
            return RenderAsXL(_reportName, Toggle, out _hlinks, out _error);
        }

        /// <summary>
        /// Renders to Excel, or to MHTML when the RS-MHTML option is on, and returns the path of a
        /// new temporary file. On failure it returns null with the error message in _error, after
        /// at most one retry with the last values that rendered successfully.
        /// </summary>
        public string RenderAsXL(string aPath, string showHideToggle,
                                out ArrayList _hlinks, out string _error)
        {
            _error = null;
            _hlinks = null;
            this._onConnect();

            ParameterValue[] _ptsreturned;
            Warning[] _warn;
            string[] _streams;
            string _contentType, _extension, _format;
            string _filetype;

            _format = (IAService.IsOptOption("RS-MHTML")) ? "MHTML" : "EXCEL";
            _filetype = (_format == "MHTML") ? ".html" : ".xls";

            // _onConnect runs before this check, so the proxy exists even when the check fails and
            // the method returns early.
            if (!this.CheckConnection()) return null;

            byte[] _bytes = null;

            try
            {
                 _bytes = rsService.Render(aPath, _format,
                          null, _devInfoForXLRender(),
                           _paramsForRender(aPath),
                            null,
                             showHideToggle,
                          out _contentType, out _extension,
                          out _ptsreturned, out _warn, out _streams);
            }
            catch (System.Web.Services.Protocols.SoapException ex)
            {
                // Logs the server's fault detail together with the parameter values that were
                // sent, which is usually what a render failure depends on.
                IAReport.__e("Render throws : " + ex.Message, ex.InnerException);
                IAReport.Log("OuterXml:" + ex.Detail.OuterXml);
                IAReport.Log("ParameterV: " + _paramVString());
                _error = ex.Message;
                _bytes = null;
            }
            catch (System.Exception ex)
            {
                IAReport.__e("Render throws exception", ex);
                _error = ex.Message;
                _bytes = null;
            }
            // The path becomes current and the session id is kept even when the render failed.
            this._onReport = aPath;

            _onSession.SessionId = rsService.SessionHeaderValue.SessionId;
            rsref = _onSession.SessionId;

            if (_bytes != null)
            {

                // Only values that rendered successfully become the fallback snapshot.
                _LastParameterV = _CloneHashTable(this._ParameterV);

                string _rand = IAService.FindTemp();
                _rand = Path.Combine(_rand, "RS" + Guid.NewGuid().ToString() + _filetype);

                // RSParse writes the bytes to the file and returns the hyperlinks it collected.
                _hlinks = RSParse.ParseToFile(_rand, _bytes, this.YourRef);

                return _rand;
            }
            else
            {
                // The snapshot is restored and then cleared before the recursive call, so a second
                // failure finds _LastParameterV null and returns null instead of retrying again.
                if (_ParameterV != null && _LastParameterV != null)
                {
                    _ParameterV = _CloneHashTable(_LastParameterV);
                    IAReport.Log("Switching to params:" + _paramVString());
                    _LastParameterV = null;
                    return this.RenderAsXL(aPath, showHideToggle, out _hlinks, out _error);
                }
            }
            return null;
        }

        //
        // keep these a copy of what we are doing, so we can re-run this bit of IAService
        //

        public void SaveXML(string toFile)
        {
            // Writes to a file and closes the writer; the overload below leaves closing to the
            // owner of the saver.
            IAXmlWriter _xmlw = new IAXmlWriter(toFile);
            this._xmlsave(_xmlw);
            _xmlw._close();
        }

        public void SaveXML(IAXmlSave saver)
        {
            IAXmlWriter _xmlw = saver._writer();
            this._xmlsave(_xmlw);
        }

        /// <summary>
        /// Returns null when loading recorded no errors, and otherwise the error block. An
        /// exception thrown while reading is reported through IAReport rather than rethrown.
        /// </summary>
        public IAErrorBlock LoadXML(IAXmlReader _xmlr)
        {
            IAErrorBlock _errors = new IAErrorBlock(this);

            try
            {
                _xmlload(_xmlr, _errors);
            }
            catch (Exception _ex)
            {
                IAReport.__e(_ex, this, IAExceptionCodes.IA_TXT_EX_RSLXLML, "IASQLRS - LoadXML", _ex.Message, true);
            }

            if (_errors.Count == 0) return null;
            return _errors;
        }

        public IAErrorBlock LoadXML(string inFile, bool checkAll)
        {
            // The reader is opened and closed here, around the shared LoadXML overload.
            IAXmlReader _xmlr = new IAXmlReader(inFile);
            IAErrorBlock _ib = LoadXML(_xmlr);

            _xmlr._close();

            return _ib;
        }

        public IAErrorBlock LoadXML(IAXmlRestore restorer)
        {
            IAXmlReader _xmlr = restorer._reader();

            return LoadXML(_xmlr);
        }

        public IAErrorBlock LoadXML(string aString)
        {
            IAXmlReader _xmlr = new IAXmlReader(aString, true);

            IAErrorBlock _iar = LoadXML(_xmlr);

            _xmlr._close();

            return _iar;
        }

        internal void _xmlsave(IAXmlWriter _xmlw)
        {
            // Element order is SQLRS, URL, REPORT, PARAMS with one P per value, then DevInfo;
            // _xmlload matches the elements in this same order.
            _xmlw._node("SQLRS");

            _xmlw._node("URL"); _xmlw._data(Url); _xmlw._end();

            _xmlw._attr("REPORT", "name", _onReport);

            //
            // save any current parameters ...
            //
            _xmlw._node("PARAMS");
            ParameterValue[] _pvs = null;
            try
            {
                // Packing goes through _paramsForRender, so saving may contact the server and fill
                // in defaults.
                _pvs = _paramsForRender(_onReport);
                if (_pvs != null)
                {
                    foreach (ParameterValue _pv in _pvs)
                    {
                        _xmlw._attr("P", "name", _pv.Name, "value", _pv.Value);
                    }
                }
            }
            catch { }
            if (_pvs == null)
            {
                if (_ParameterV != null || _LastParameterV != null)
                {

                    // With nothing packed, the last successfully rendered values are preferred
                    // over the current ones.
                    Hashtable _targ = (_LastParameterV != null) ? _LastParameterV : _ParameterV;
                    foreach (DictionaryEntry _de in _targ)
                    {
                        _xmlw._attr("P", "name", (string)_de.Key, "value", (string)_de.Value);
                    }
                }
            }
            _xmlw._end();

            _xmlw._node("DevInfo");
            _xmlw._attr("OmitDocumentMap", "v", Convert.ToString(OmitDocumentMap));
            _xmlw._attr("OmitFormulas", "v", Convert.ToString(OmitFormulas));
            _xmlw._attr("RemoveSpace", "v", RemoveSpace);
            _xmlw._end();

            _xmlw._end();

        }

        /// <summary>
        /// Reads the layout written by _xmlsave in the same order. Url goes through its setter, so
        /// the connection state resets, while the report name is written straight into the field,
        /// so the Report setter's clearing is bypassed.
        /// </summary>
        internal void _xmlload(IAXmlReader _xmlr, IAErrorBlock _errors)
        {
            _xmlr._match("SQLRS");
            _xmlr._match("URL"); Url = _xmlr._data();
            _xmlr._match("REPORT", "name", out _onReport);

            _xmlr._match("PARAMS");

            // The saved values replace any current ones. A non-empty set is also copied into the
            // snapshot, so a failing first render can retry with them, and an empty set leaves
            // both tables null.
            _ParameterV = new Hashtable();
            string _name, _value;
            while (_xmlr._match_multi("P", "name", out _name, "value", out _value))
            {
                _ParameterV[_name] = _value;
            }

            if (_ParameterV.Count == 0)
            {
                _ParameterV = this._LastParameterV = null;
            }
            else
            {
                _LastParameterV = _CloneHashTable(_ParameterV);
            }

            _xmlr._match("DevInfo");
            _xmlr._match("OmitDocumentMap", "v", out _name);
            // Convert.ToBoolean accepts the "True"/"False" written on save; other text throws, and
            // LoadXML reports that exception.
            OmitDocumentMap = Convert.ToBoolean(_name);

            _xmlr._match("OmitFormulas", "v", out _name);
            OmitFormulas = Convert.ToBoolean(_name);

            _xmlr._match("RemoveSpace", "v", out _name);
            RemoveSpace = _name;

        }


    }
}
