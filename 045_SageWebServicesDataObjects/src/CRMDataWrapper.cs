/*
 * Drives a CRM web service through one proxy held in a field. Logon creates the proxy, logs on and
 * stores the returned session id in its session header. Logoff checks that header and ends the
 * session. ResetOrderStatus logs on, sends one order update and logs off in a finally block. Logon
 * must run before Logoff or any other call that uses the proxy. Each method logs entry and
 * completion, and rewraps any exception in a new one whose message names the method, keeping the
 * original as the inner exception.
 */
using System;
using System.Configuration;
using Sage.Web.Services.DataObjects.CRM.WebServices;
using Sage.Web.Services.Framework;

namespace Sage.Web.Services.DataObjects
{
    /// <summary>
    /// Unified class for handing Create, Update and Delete transactions
    /// </summary>
    public class CRMDataWrapper
    {
        /// <summary>
        /// Proxy shared by all methods; it is null until Logon runs and is replaced by a fresh
        /// instance on each Logon.
        /// </summary>
        Sage.Web.Services.DataObjects.CRM.WebServices.WebService webservice;
        
        #region Session

        #region Logon

        public void Logon(string username, string password)
        {
            string methodName = "Sage.Web.Services.DataObjects.CRMDataWrapper.Logon";
            // Only the user name is logged; the password is masked.
            Logger.Debug(String.Format("{0}({1}, ****)", methodName, username));

            try
            {
                webservice = new Sage.Web.Services.DataObjects.CRM.WebServices.WebService();

                logonresult logonResult = webservice.logon(username, password);

                // Attaching the session header makes later calls on this proxy carry the session
                // id returned by logon.
                webservice.SessionHeaderValue = new Sage.Web.Services.DataObjects.CRM.WebServices.SessionHeader();
                webservice.SessionHeaderValue.sessionId = logonResult.sessionid;

                Logger.Debug(String.Format("{0} complete.", methodName));
            }
            catch (Exception ex)
            {
                string error = String.Format("Exception in {0}: {1}", methodName, ex.Message);
                Logger.Error(error);
                throw new Exception(error, ex);
            }

        }

        #endregion //Logon

        #region Logoff

        public void Logoff()
        {
            string methodName = "Sage.Web.Services.DataObjects.CRMDataWrapper.Logoff";
            Logger.Debug(String.Format("{0}()", methodName));

            // These checks run in order so that each dereference is guarded; failing any of them
            // means Logon has not completed on this instance.
            if (webservice == null)
            {
                throw new Exception(String.Format("{0}: CRM web service not initialised - web service is null.", methodName));
            }
            if (webservice.SessionHeaderValue == null)
            {
                throw new Exception(String.Format("{0}: CRM web service not initialised - SessionHeaderValue is null.", methodName));
            }
            if (String.IsNullOrEmpty(webservice.SessionHeaderValue.sessionId))
            {
                throw new Exception(String.Format("{0}: CRM web service not initialised - sessionId is null or empty.", methodName));
            }

            try
            {
                logoffresult logoffResult = webservice.logoff(webservice.SessionHeaderValue.sessionId);

                // A failed logoff result is only logged, not thrown, so the method still completes
                // normally.
                if (!logoffResult.success)
                {
                    Logger.Error("The call to Logoff from the CRM web services failed.");
                }

                Logger.Debug(String.Format("{0} complete.", methodName));

            }
            catch (Exception ex)
            {
                string error = String.Format("Exception in {0}: {1}", methodName, ex.Message);
                Logger.Error(error);
                throw new Exception(error, ex);
            }

        }

        #endregion //Logoff

        #endregion //Session

        #region ... Public Methods ...

        public void ResetOrderStatus(string crmOrderID)
        {
            string methodName = "Sage.Web.Services.DataObjects.CRMDataWrapper.ResetOrderStatus";
            Logger.Debug(String.Format("{0}({1})", methodName, crmOrderID));
            
            try
            {
                // The CRM account comes from appSettings, else admin with an empty password.
                Logon(ConfigurationManager.AppSettings["Sage.Web.Services.DataObjects.CRMDataWrapper.UserName"] ?? "admin",
                    ConfigurationManager.AppSettings["Sage.Web.Services.DataObjects.CRMDataWrapper.Password"] ?? String.Empty);
               
                ewarebase[] list = new ewarebase[1];
                orders newOrder = new orders();
                // Convert.ToInt32 throws on a non-numeric ID such as "12a", which the catch
                // rewraps; a null ID converts to 0.
                newOrder.orderquoteid = Convert.ToInt32(crmOrderID);
                // With XML serialization, a value member paired with a Specified flag is sent only
                // when that flag is true, so without this line the order ID would be left out of
                // the request.
                newOrder.orderquoteidSpecified = true;
                newOrder.synchstatus = "notlinked";
                list[0] = newOrder;
                
                // The update sends only the order ID and the new synch status for the orders
                // entity.
                updateresult updateStatusResult = webservice.update("orders", list);
                
                // An unsuccessful update is logged but not thrown.
                if (!updateStatusResult.updatesuccess)
                {
                    Logger.Error(String.Format("The update of CRM Order {0} using the CRM web services failed.", crmOrderID));
                }

                Logger.Debug(String.Format("{0} complete.", methodName));
                
            }
            catch (Exception ex)
            {
                string error = String.Format("Exception in {0}: {1}", methodName, ex.Message);
                Logger.Error(error);
                throw new Exception(error, ex);
            }
            finally
            {
                // Ending the session here runs whether the update succeeded or threw.
                Logoff();
            }
        }
              
        #endregion //Public Methods
    }
}
