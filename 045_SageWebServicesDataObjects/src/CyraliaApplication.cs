using System;
using System.Collections.Generic;
using Sage.Accounting;
using Sage.Web.Services.Framework;

namespace Sage.Web.Services.DataObjects
{
    /// <summary>
    /// wrapper for the Sage.Accounting.Application instance
    /// </summary>
    public class CyraliaApplication
    {
        /// <summary>
        /// Every successful Connect appends its context here. Nothing in this class removes
        /// entries.
        /// </summary>
        public List<CyraliaSessionContext> SessionList = new List<CyraliaSessionContext>();

        private Sage.Accounting.Application _cyralia;
        
        /// <summary>
        /// The application is created on first use, so reads through this property never return
        /// null.
        /// </summary>
        private Sage.Accounting.Application cyraliaApplication
        {
            get
            {
                if (_cyralia == null)
                {
                    _cyralia = new Sage.Accounting.Application();
                }

                return _cyralia;
            }
            set
            {
                _cyralia = value;
            }
        }       

        /// <summary>
        /// Get the current session handle.
        /// </summary>
        public int SessionHandle
        {
            get { return cyraliaApplication.SessionHandle; }
        }

        /// <summary>
        /// Class constructor
        /// </summary>
        public CyraliaApplication()
        {
        }

        /// <summary>
        /// Set the application session handle.
        /// </summary>
        /// <param name="id">The session handle to set</param>
        public void SetSessionHandle(int id)
        {
            string methodName = "Sage.Web.Services.DataObjects.CyraliaApplication.SetSessionHandle";
            Logger.Debug(String.Format("{0}({1})", methodName, id));

            try
            {
                cyraliaApplication.SessionHandle = id;
                
                Logger.Debug(String.Format("{0} complete.", methodName));
            }
            catch (Exception ex)
            {
                string error = String.Format("Exception in {0}: {1}", methodName, ex.Message);
                Logger.Error(error);
                // Logs both the old and the new handle so a rejected change can be traced.
                Logger.Error(string.Format("{0}: Old SessionHandle={1}, New SessionHandle={2}.", methodName, cyraliaApplication.SessionHandle, id));
                throw new Exception(error, ex);
            }
        }
        
        /// <summary>
        /// Reset the context so that, when requested, a new context will be generated.
        /// </summary>
        public void ResetSessionHandle()
        {
            // Handle 0 means no session. Per the summary, a new context will be generated on the
            // next request.
            SetSessionHandle(0);
        }

        /// <summary>
        /// Connect to the Cyralia Service.
        /// </summary>        
        /// <param name="username">The name of the user to connect</param>
        /// <param name="password">User's password</param>
        /// <param name="companyName">The name of the company (not the id) to connect to</param>
        /// <returns>A CyraliaSessionContext object if successful</returns>
        public CyraliaSessionContext Connect(String username, String password, String companyName)
        {
            if (username == null)
                throw new ArgumentNullException("username");
            if (password == null)
                throw new ArgumentNullException("password");
            if (companyName == null)
                throw new ArgumentNullException("companyName");

            // A blank username is rejected, but a blank password is allowed, because only a null
            // password is refused.
            if (username.Length < 1) { throw new ArgumentException("username must not be blank.", "username"); }
            if (companyName.Length < 1) { throw new ArgumentException("companyName must not be blank.", "companyName"); }

            Logger.GetLogger().Debug("(" + username + ", ****, " + companyName + ")");

            bool companyFound = false;

            CyraliaSessionContext context = null;
            
            try
            {
                // connect to the Cyralia application using the supplied credentials
                cyraliaApplication.Connect(username, password);
                
                // find the company
                foreach (Sage.Accounting.Company company in cyraliaApplication.Companies)
                {
                    Logger.GetLogger().Debug(String.Format("Found Sage 200 Company \"{0}\".", company.Name));
                    // Companies are matched by name, ignoring case, and the first match wins. For
                    // example, "demo" matches "Demo".
                    if (company.Name.ToLower() == companyName.ToLower())
                    {
                        cyraliaApplication.ActiveCompany = company;
                        companyFound = true;
                        Logger.GetLogger().Debug(String.Format("Set Sage 200 Active Company to \"{0}\".", company.Name));
                        break;
                    }
                }
                
                // if the specified company was not found report an error
                if (!companyFound)
                {
                    Logger.GetLogger().Debug(String.Format("The specified Company \"{0}\" was not found in the Sage 200 list of Companies.", companyName));
                    throw new Exception(String.Format("The specified Company \"{0}\" was not found in the Sage 200 list of Companies.", companyName));
                }

                // Second check: the name matched, but the active company did not take effect.
                if (cyraliaApplication.ActiveCompany == null)
                {
                    Logger.GetLogger().Debug(String.Format("Unable to set active company. User credentials invalid?"));
                    throw new Exception(String.Format("Unable to set active company. User credentials invalid?"));
                }

                // The context records the session handle that is current after connecting.
                context = new CyraliaSessionContext(SessionHandle, companyName);
                SessionList.Add(context);

                Logger.GetLogger().Debug("Complete");
                
                return context;
            }
            catch (Exception ex)
            {
                Logger.Error("Unable to connect to the Sage 200 application: " + ex.Message);
                // Every failure, including the company-not-found case, is rewrapped with the same
                // prefix.
                throw new Exception("Unable to connect to the Sage 200 application: " + ex.Message, ex);
            }
        }

        /// <summary>
        /// Disconnect from the Cyralia service
        /// </summary>
        public void Disconnect()
        {
            if (cyraliaApplication != null)
            {
                cyraliaApplication.Disconnect();
            }

            // Sets the handle to 0 after disconnecting, so the next use starts a new session.
            ResetSessionHandle();
        }
    }
}
