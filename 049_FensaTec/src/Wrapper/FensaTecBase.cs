/*
 * Runs a named function from a plugin assembly file for a COM caller, inside a new child
 * application domain. ExecWebPage resolves the file to a full path. If the file exists, it creates
 * a CRMWrapper in the child domain, hands it the caller's web object and asks it to run the
 * function. A finally block then tells the worker to unload the page and unloads the domain.
 * Errors are reported to the caller through the web object's AddError.
 */
using System.IO;
using System.Reflection;
using System;
using System.Runtime.InteropServices;
using FensaTec;
using FensaTec.Errors;
using System.Security.Policy;

namespace FensaTec.Wrapper
{
    /// <summary>
    /// No class interface is generated, so COM clients reach this class only through IFensaTecBase.
    /// </summary>
    [ClassInterface(ClassInterfaceType.None)]
    [ComVisible(true)]
    public class FensaTecBase : IFensaTecBase
    {
        // IFensaTecBase Implementation

        public void ExecWebPage(ICrmWebObject WebObject, 
            string APluginFile, string AFunctionToCall, string trustLevel)
        {
            BravaVia trace = new BravaVia();
            // An empty function name is reported as an error, and nothing is loaded.
            if (AFunctionToCall == "")
            {
                WebObject.AddError("No Function named.");
            }else
            {
                try
                {
                    trace.AddTrace("ExecWebPage," + APluginFile + "," + AFunctionToCall);

                    // check that file exists
                    FileInfo fi = new FileInfo(APluginFile);
                    string fullFileName = fi.FullName;
                    trace.AddTrace("fullFileName " + fullFileName);
                    if (File.Exists(fullFileName))
                    {
                        //Create a separate appdomain per assemebly to prevent the CLR from caching
                        AppDomainSetup setup = new AppDomainSetup();
                        trace.AddTrace("Created AppDomin");
                
                        Evidence ev = new Evidence(AppDomain.CurrentDomain.Evidence);
                        trace.AddTrace("Set domain settings");
                        
                        AppDomain childDomain = AppDomain.CreateDomain("FensaTecAddIns", null);

                        LogAssemblyDetails(childDomain.BaseDirectory);

                        
                        // CreateInstanceAndUnwrap builds the CRMWrapper in the child domain from
                        // this assembly's full name, so the plugin is loaded there and not in the
                        // current domain.
                        CRMWrapper remoteWorker = 	(CRMWrapper)childDomain.CreateInstanceAndUnwrap(System.Reflection.Assembly.GetExecutingAssembly().FullName, "FensaTec.Wrapper.CRMWrapper");

                        remoteWorker.SetWebPage(WebObject);

                        DebugMessage("got remote worker ");

                        try 
                        {
					        // Only FensaTecException is caught here and shown to the user. Other
					        // exceptions still run the finally block and are then handled by the
					        // outer catch.
					        remoteWorker.ExecWebPageNew(fullFileName, AFunctionToCall);
                        } 
                        catch(FensaTecException SecEx) 
                        {
     	                    CRMWrapper.LogMessage("FensaTecBase-ExecWebPage-ERROR: " + SecEx.Message, WebObject);
                            WebObject.AddError(SecEx.Message);
                        }
                        finally 
                        {
                            // The page is unloaded through the worker before the domain is
                            // unloaded, because calls to the worker fail once its domain is gone.
                            remoteWorker.UnloadWebPage();
                            trace.AddTrace("NET - UNLOAD app domain:");
                            AppDomain.Unload(childDomain);
                        }
                    } // end if file exists
                    else 
                    {
                        WebObject.AddError("assembly does not exist " + APluginFile);
                    }
                } 
                catch (Exception ex)
                {
     	            CRMWrapper.LogMessage("FensaTecBase-ExecWebPage-ERROR: " + ex.Message, WebObject);
                    WebObject.AddError("Exception in PritaRen project <Br><br><br>Message:  " + ex.Message);
                }
                finally 
                {
                    trace.Dispose();
                }
            }
        }


        public static void ExecExternalLogin(string AUserName, string APassword, 
            string ADllName, string AFunctionName)
        {
        }

        private void DebugMessage(string message)
        {
        }

        private void LogAssemblyDetails(string adBaseDirectory)
        {
        }
    }
}
