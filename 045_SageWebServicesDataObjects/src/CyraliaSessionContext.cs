using System;
using Sage.Web.Services.Framework;
using Sage.Common.Data;
using Sage.Common.DataAccess;
using Sage.Accounting.Common;
using Sage.ObjectStore;
using Sage.ObjectStore.Builder;

namespace Sage.Web.Services.DataObjects
{
    /// <summary>
    /// Class to hold the current context of a session
    /// </summary>
    public class CyraliaSessionContext
    {
        #region Private fields

        /// <summary>
        /// A handle of 0 with an empty company name is the state after Reset and shows there is no
        /// live session.
        /// </summary>
        private int _SessionHandle = 0;         // Session Handle - the unique identifier of this session in Cyralia.
        private string _CompanyName = "";       // Company name that this session is connected to.
        private bool _IsSessionActive = false;  // Is the session active ?

        #endregion

        #region Public Properties

        /// <summary>
        /// Get the session handle for this session
        /// </summary>
        public int SessionHandle { get { return _SessionHandle; } }

        /// <summary>
        /// Get the company name for this session
        /// </summary>
        public string CompanyName { get { return _CompanyName; } }

        /// <summary>
        /// Is the session still active ?
        /// </summary>
        public bool IsSessionActive { get { return _IsSessionActive; } set { _IsSessionActive = value; } }

        #endregion

        #region Public Methods

        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="sessionHandle"></param>
        public CyraliaSessionContext(int sessionHandle, string companyName)
        {
            _SessionHandle = sessionHandle;
            _CompanyName = companyName;
            // A new context always starts active; only Reset or the setter marks it inactive.
            _IsSessionActive = true;
        }

        /// <summary>
        /// Resets the record.
        /// </summary>
        public void Reset()
        {
            // Reset clears all three fields together, so a reset context can never look active or
            // keep its old handle.
            String procName = "Sage.Web.Services.DataObjects.CyraliaSessionContext.Reset";
            Logger.Debug(String.Format("{0}()", procName));
            // Only plain field assignments and logging happen inside this block.
            try
            {
                _CompanyName = "";
                _IsSessionActive = false;
                _SessionHandle = 0;
                Logger.Debug(String.Format("{0} complete.", procName));
            }
            catch (Exception e)
            {
                String msg = string.Format("Exception in {0}: {1}", procName, e.Message);
                Logger.Error(msg);
                throw new Exception(msg, e);
            }
        }


        #endregion
    }
}
