namespace Sage.Web.Services.BusinessLogic
{
    using System;
    using System.Collections.Generic;
    
    using Sage.Web.Services.DataObjects;
    using Sage.Web.Services.Framework;
    
    /// <summary>
    /// This class encapsulates connectivity to the Sage 200 application.
    /// </summary>
    public sealed class CyraliaIntegrator
    {
        #region [ Static Members ]

        /// <summary>
        /// Every read and write of liveSessions, deadSessions and the session flags happens while
        /// this object is locked, so concurrent web requests cannot claim the same session context.
        /// </summary>
        static readonly object lockingObject;
        /// <summary>
        /// Maps a caller's sessionID to the one CyraliaApplication that owns all of that caller's
        /// session contexts; a further connect under a sessionID adds its context there.
        /// </summary>
        static Dictionary<string, CyraliaApplication> liveSessions;
        /// <summary>
        /// Handles recorded here have been disconnected. The list is only ever added to and is
        /// never read back.
        /// </summary>
        static List<int> deadSessions;
        static string applicationPath;
        static readonly CyraliaIntegrator instance;
        public static CyraliaIntegrator Instance { get { return CyraliaIntegrator.instance; } }

        #endregion [ Static Members ]


        #region [ Constructors ]

        /// <summary>
        /// All statics are set up in this constructor. The lock object and collections therefore
        /// exist before the singleton instance can be used.
        /// </summary>
        static CyraliaIntegrator()
        {
            lockingObject = new object();
            liveSessions = new Dictionary<string, CyraliaApplication>();
            deadSessions = new List<int>();
            applicationPath = null;
            instance = new CyraliaIntegrator();
        }

        // This class is not publicly instantiable. Use its singleton instance.
        private CyraliaIntegrator() { }

        #endregion [ Constructors ]


        /// <summary>
        /// This method, given the specied SessionID, tries to find an available 
        /// (i.e. not already in use) CyraliaSessionContext object that is connected to 
        /// the specified company.
        /// </summary>
        /// <param name="companyName"></param>
        /// <param name="sessionID"></param>
        /// <returns></returns>
        private CyraliaSessionContext GetExistingSessionContext(string companyName, string sessionID)
        {
            #region [ Initial validation ]

            if ( companyName == null ) { throw new ArgumentNullException("companyName"); }
            if ( sessionID == null ) { throw new ArgumentNullException("sessionID"); }

            if ( companyName.Length < 1 ) { throw new ArgumentException("companyName must not be blank.", "companyName"); }
            if ( sessionID.Length < 1 ) { throw new ArgumentException("sessionID must not be blank.", "sessionID"); }

            #endregion [ Initial validation ]

            Logger.GetLogger().Debug("(" + companyName + ", " + sessionID + ")");

            CyraliaSessionContext result = null;

            try
            {
                CyraliaApplication sageApplication = null;

                // The lookup, the check of IsSessionActive and setting that flag to true must all
                // happen under one lock. If they were split, two requests could both claim the
                // same idle context.
                lock (lockingObject)
                {
                    // Does a session handle exist for the specified sessionID? 
                    // Get a reference to the class used by all sessions..
                    if (!liveSessions.TryGetValue(sessionID, out sageApplication))
                    {
                        // No session handle established for the specified sessionID..
                        // so of course we can't do this..
                        return null;
                    }

                    if (sageApplication == null)
                    {
                        // Session handle exists for the specified sessionID, but exists but contains a null reference to 
                        // an application object.  Should not happen, but of course we can't do this..
                        return null;
                    }

                    // Iterate through the session contexts associated with this application.
                    // Find an UNUSED session context connected to the specified company
                    foreach (CyraliaSessionContext sessionContext in sageApplication.SessionList)
                    {
                        // Company names are matched without regard to case, so "Acme" and "ACME"
                        // share a context. ToLower uses the current culture.
                        if (sessionContext.IsSessionActive == false
                         && sessionContext.CompanyName.ToLower() == companyName.ToLower())
                        {
                            sessionContext.IsSessionActive = true;
                            // The application is switched to this context's handle before
                            // returning it, so later calls on the application act for this
                            // context.
                            sageApplication.SetSessionHandle(sessionContext.SessionHandle);
                            result = sessionContext;
                            break;
                        }
                    }
                }

                Logger.GetLogger().Debug("Complete");
                return result;
            }
            catch (Exception ex)
            {
                Logger.Error("Unable to get exisitng session context: " + ex.Message);
                throw new Exception("Unable to get exisitng session context: " + ex.Message);
            }
        }


        /// <summary>
        /// This method connects to the Sage 200 Application or manages the sessions associated with the 
        /// connection.
        /// </summary>
        /// <param name="username"></param>
        /// <param name="password"></param>
        /// <param name="companyName"></param>
        /// <returns>A populated CyraliaSessionContext object.</returns>
        private CyraliaSessionContext CreateNewSessionContext(string username, string password, string companyName, string sessionID)
        {
            #region [ Initial Validation ]

            if ( username == null ) { throw new ArgumentNullException("username"); }
            if ( password == null ) { throw new ArgumentNullException("password"); }
            if ( companyName == null ) { throw new ArgumentNullException("companyName"); }
            if ( sessionID == null ) { throw new ArgumentNullException("sessionID"); }

            if ( username.Length < 1 ) { throw new ArgumentException("username must not be blank.", "username"); }
            if ( companyName.Length < 1 ) { throw new ArgumentException("companyName must not be blank.", "companyName"); }
            if ( sessionID.Length < 1 ) { throw new ArgumentException("sessionID must not be blank.", "sessionID"); }

            #endregion [ Initial Validation ]

            Logger.GetLogger().Debug("(" + username + ", ********, " + companyName + ", " + sessionID + ")");

            CyraliaApplication sageApplication = null;
            CyraliaSessionContext sessionContext = null;

            try
            {
                // Connecting and registering happen under the same lock. Another request therefore
                // never sees a half-registered sessionID.
                lock ( lockingObject )
                {
                    if ( !liveSessions.TryGetValue(sessionID, out sageApplication) || sageApplication == null )
                    {
                        sageApplication = new CyraliaApplication();
                        sessionContext = sageApplication.Connect(username, password, companyName);
                        liveSessions[sessionID] = sageApplication;
                    }
                    else
                    {
                        sessionContext = sageApplication.Connect(username, password, companyName);
                    }
                }

                Logger.GetLogger().Debug("Complete");
                return sessionContext;
            }
            catch ( Exception ex )
            {
                Logger.GetLogger().Error("Unable to create new session context: " + ex.Message);
                throw new Exception("Unable to create new session context: " + ex.Message);
            }
        }

        /// <summary>
        /// Path to the application.
        /// </summary>
        public static string ApplicationPath
        {
            get 
            { 
                // Reading the path before it has been set throws. A null path is never returned.
                if ( applicationPath == null ) { throw new Exception("Application path not set."); }
                return applicationPath; 
            }

            set 
            {
                // Null is rejected, but an empty string is accepted.
                if ( value == null ) { throw new Exception("Application path not set."); }
                applicationPath = value; 
            }
        }
        /// <summary>
        /// This method connects to the Sage 200 Application or manages the sessions associated with the 
        /// connection.
        /// </summary>
        /// <param name="username"></param>
        /// <param name="password"></param>
        /// <param name="companyName"></param>
        /// <returns>A populated CyraliaSessionContext object.</returns>
        public CyraliaSessionContext Connect(string username, string password, string companyName, string sessionID)
        {
            #region [ Validation ]

            if ( username == null ) { throw new ArgumentNullException("username"); }
            if ( password == null ) { throw new ArgumentNullException("password"); }
            if ( companyName == null ) { throw new ArgumentNullException("companyName"); }
            if ( sessionID == null ) { throw new ArgumentNullException("sessionID"); }

            if ( username.Length < 1 ) { throw new ArgumentException("username must not be blank.", "username"); }
            if ( companyName.Length < 1 ) { throw new ArgumentException("companyName must not be blank.", "companyName"); }
            if ( sessionID.Length < 1 ) { throw new ArgumentException("sessionID must not be blank.", "sessionID"); }

            #endregion [ Validation ]

            Logger.GetLogger().Debug(string.Format("({0}, {1}, {2}, {3})", username, "********", companyName, sessionID));

            CyraliaSessionContext result = null;

            try
            {
                // Make sure this gets set for *all* code paths.
                result = null;

                // Is there an existing session context available..?
                result = GetExistingSessionContext(companyName, sessionID);
                if ( result == null )
                {
                    // OK. create a new session context..
                    result = CreateNewSessionContext(username, password, companyName, sessionID);
                }

                if ( result == null ) { throw new Exception("Unable to create session context."); }

                Logger.GetLogger().Debug("Complete");
                return result;
            }
            catch ( Exception ex )
            {
                Logger.GetLogger().Error("Unable to connect to the Sage 200 application: " + ex.Message);
                throw new Exception("Unable to connect to the Sage 200 application: " + ex.Message);
            }
        }

        /// <summary>
        /// This method resets the session context to an unused state, allowing 
        /// the session context to be used elsewhere.
        /// </summary>
        /// <param name="sessionContext"></param>
        /// <param name="sessionID"></param>
        public void ResetSessionContext(CyraliaSessionContext sessionContext, string sessionID)
        {
            #region [ Initial Validation ]

            if ( sessionContext == null ) { throw new ArgumentNullException("sessionContext"); }
            if ( sessionID == null ) { throw new ArgumentNullException("sessionID"); }
            if ( sessionID.Length < 1 ) { throw new ArgumentException("sessionID must not be blank.", "sessionID"); }

            #endregion [ Initial Validation ]

            CyraliaApplication sageApplication;

            Logger.Debug("CyraliaIntegrator.ResetSessionContext(" + sessionContext.ToString() + ", " + sessionID + ")");

            try
            {
                lock(lockingObject)
                {
                    // Does a session handle exist for the specified sessionID? 
                    // Get a reference to the class used by all sessions..
                    if (!liveSessions.TryGetValue(sessionID, out sageApplication))
                    {
                        return;
                    }

                    // Session handle exists for the specified sessionID, but exists but contains a null reference to 
                    // an application object.  Should not happen, but of course we can't do this..
                    if ( sageApplication == null ) 
                    { 
                        return;
                    }

                    // Iterate through the session contexts associated with this application.
                    // Reset the session context for the specified session handle..
                    foreach ( CyraliaSessionContext itemSessionContext in sageApplication.SessionList )
                    {
                        // Contexts are matched by handle. If no context in this session's list
                        // matches, the flag is left unchanged and the handle is still reset.
                        if ( itemSessionContext.SessionHandle == sessionContext.SessionHandle )
                        {
                            sessionContext.IsSessionActive = false;
                            break;
                        }
                    }

                    // When running under ASP.net, this is the handle for the 
                    // current application (and must be reset)..
                    sageApplication.ResetSessionHandle();
                }
            }
            catch ( Exception ex )
            {
                Logger.Error("Unable to reset session context of the Sage 200 application: " + ex.Message);
                throw new Exception("Unable to reset session context of the Sage 200 application: " + ex.Message);
            }
        }

        /// <summary>
        /// Disconnects every idle context under the sessionID. The sessionID is removed only if no
        /// context is still active. Otherwise the idle ones are already disconnected and an
        /// exception is thrown.
        /// </summary>
        public void Disconnect(string sessionID)
        {
            #region [ Initial Validation ]

            if (sessionID == null) { throw new ArgumentNullException("sessionID"); }

            if (sessionID.Length < 1) { throw new ArgumentException("sessionID must not be blank.", "sessionID"); }

            #endregion [ Initial Validation ]

            Logger.Debug("CyraliaIntegrator.Disconnect(" + sessionID + ")");

            bool allSessionsInactive = true;

            try
            {
                CyraliaApplication sageApplication;

                lock(lockingObject)
                {
                    // Does a session handle exist for the specified sessionID? 
                    // Get a reference to the class used by all sessions..
                    if (!liveSessions.TryGetValue(sessionID, out sageApplication))
                    {
                        return;
                    }

                    // Logon specified, but the manager does not contain a class for the logon..
                    // something is wrong, but of course we can't do this..
                    if (sageApplication == null)
                    {
                        return;
                    }

                    // Iterate through the session contexts associated with this application.
                    // Reset the session context for the specified session handle..
                    foreach (CyraliaSessionContext itemSessionContext in sageApplication.SessionList)
                    {
                        // Cannot disconnect whilst there are unreferenced session handles..
                        if (itemSessionContext.IsSessionActive == true)
                        {
                            allSessionsInactive = false;
                        }
                        else
                        {
                            // Tell the cyraliaapplication instance to use the current session handle..
                            sageApplication.SetSessionHandle(itemSessionContext.SessionHandle);

                            // Disconnect the Sage 200 application.
                            sageApplication.Disconnect();
                            // Record the use of the session handle..
                            deadSessions.Add(itemSessionContext.SessionHandle);
                            // Important - tell the session context that it has been disconnected.
                            itemSessionContext.Reset();
                        }
                    }

                    if (allSessionsInactive)
                    {
                        // Remove the session information from the session manager..
                        liveSessions.Remove(sessionID);
                    }
                    else
                    {
                        // This is thrown inside the lock. The sessionID stays in liveSessions
                        // while its idle contexts are already disconnected.
                        throw new Exception("One or more Sage 200 application sessions are currently active.");
                    }
                }
            }
            catch (Exception ex)
            {
                Logger.Error("Unable to reset session context of the Sage 200 application: " + ex.Message);
                throw new Exception("Unable to reset session context of the Sage 200 application: " + ex.Message);
            }
        }
    }
}
