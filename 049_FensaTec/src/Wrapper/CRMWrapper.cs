/*
 * Holds the host's COM interfaces for the current request in static fields and runs custom page
 * code for the CRM host. ExecWebPageNew is the entry point: it relies on SetWebPage having stored
 * the web page, loads the metadata, keys, user session and dispatch interfaces from it, loads the
 * named assembly and creates the shared wrappers. It then finds a class whose name ends in
 * .AppFactory and has the requested method, invokes that method to obtain a page, and runs the
 * page's build methods. A finally block logs the trace and releases the core interfaces.
 */
using System;
using System.Reflection;
using System.Security;
using System.Security.Policy;
using System.Web;
using FensaTec.Wrapper;
using FensaTec.WebObject;
using FensaTec.Controls;
using FensaTec.Blocks;
using FensaTec.Errors;
using FensaTec.Utils;
using FensaTec.HTML;
using Sage;

namespace FensaTec.Wrapper
{
	// This class wraps the unmanaged interfaces
	// from Sage. This is intended for internal use
	// only
	internal class CRMWrapper : MarshalByRefObject
	{
		///////////////////////Private//////////////////////
		#region Private Members
		//Web Page CAN CHANGE WITH EACH CALL
		private static ICrmWebObject _iCrmWebPage;
		//Core Interfaces - populated once per project
		private static ICrmMetadata _iCrmMetadata;
		private static ICrmUserSession _iCrmUserSession;
		private static ICrmKeys _iCrmKeys;
		private static ICrmDispatch _iCrmDispatch;
		#endregion
		//////////////////////
        #region Internal Members
        //Main HTML Builder -shared across all objects
        internal static HTMLBuilder _HTMLBuilder;
        
        //Shared objects internally populated when Web Page is set
        internal static Dispatch _dispatch;
        /// <summary>
        /// These wrappers, together with _dispatch, are created by InitializeObjects; the Dispatch,
        /// UserSession and Metadata objects keep no interface of their own and read the static
        /// interface properties on each call.
        /// </summary>
        internal static Keys _keys;
        internal static UserSession _userSession;
        internal static Metadata _metadata;
        #endregion

		//uses num parms from actual unmanaged method
		#region Public Interop Methods
		public void SetWebPage(ICrmWebObject iWebPage)
		{
			// Only the static field is replaced; LoadCoreInterfaces later fetches the core
			// interfaces from it, so this must be called before ExecWebPageNew.
			_iCrmWebPage = iWebPage;
			// With the field just set, LogMessage logs through it; if a null page was passed, both
			// branches fail and false is returned.
			LogMessage("Set WebPage object reference.", iWebPage);
		}
		#endregion

		//////////////////////

		//Marked internal for CRMWrapper Only
		#region Internal Access Methods
		internal static ICrmWebObject ICrmWebPage
		{
			get { return _iCrmWebPage; }
		}

		internal static ICrmMetadata ICrmMetadata
		{
			get { return _iCrmMetadata; }
			// The setter lets other code in this assembly swap the interface directly.
			set { _iCrmMetadata = value; }
		}

		internal static ICrmUserSession ICrmUserSession
		{
			get { return _iCrmUserSession; }
			set { _iCrmUserSession = value; }
		}

		internal static ICrmKeys ICrmKeys
		{
			get { return _iCrmKeys; }
			set { _iCrmKeys = value; }
		}

		internal static ICrmDispatch ICrmDispatch
		{
			get { return _iCrmDispatch; }
			set { _iCrmDispatch = value; }
		}

		#endregion

		/// <summary>
		/// Creates new wrapper objects on every call, replacing those from earlier runs;
		/// ExecWebPageNew calls it after reading the assembly's types and before invoking the
		/// custom method, so page code can use them. A failure is logged rather than thrown, which
		/// can leave some wrappers from an earlier run in place.
		/// </summary>
		internal void InitializeObjects()
		{
			try
			{
				LogDotNetMessage("EntryPoint - Initializing dotnet objects");
                _dispatch = new Dispatch();
                _userSession = new UserSession();
                _keys = new Keys();
                _HTMLBuilder = new HTMLBuilder();
                _metadata = new Metadata();
            }
			catch (Exception e)
			{
				LogDotNetErrorMessage("EntryPoint", "SetWebPage", e.Message);
			}
		
		}

		//////////////////

		//LOGGING

		#region Logging Methods
		public static bool LogMessage(string fileName, string message, int level)
		{
			// All logging ends here and calls through the stored web page, so it throws if no page
			// has been stored; LogDotNetErrorMessage catches such failures.
			return _iCrmWebPage.LogMessage(fileName, message, level);
		}

		public static bool LogDotNetMessage(string message, int level)
		{
			return LogMessage("dotnet", message, level);
		}

		public static bool LogDotNetMessage(string message)
		{
			// Plain messages default to level 5, while LogDotNetErrorMessage defaults to level 1.
			return LogDotNetMessage(message, 5);
		}

		public static bool LogMessage(string message, ICrmWebObject webObject)
		{
			//if there is a web object then use it
            if (_iCrmWebPage != null)
                return LogDotNetMessage(message);
			
            // Falls back to the passed object when no page is stored, logging to the same "dotnet"
            // file at level 5; returns false when neither is available.
            return webObject != null && webObject.LogMessage("dotnet", message, 5);
        }

		public static bool LogDotNetErrorMessage(string className, string methodName, string message, int level)
		{
			bool success;

			try
			{
				// For example, ("SearchPage", "BuildContents", "x") gives "Class: SearchPage -
				// Method: BuildContents - Error: x".
				string msg = "Class: " + className + " - Method: " + methodName + " - Error: " + message;
				success = LogDotNetMessage(msg, level);
			}
			catch(Exception e)
			{
                // If logging itself fails, that failure's own message is logged at level 1 as a
                // last try; if that also fails, the result is false and nothing is thrown.
                try { success = _iCrmWebPage.LogMessage("dotnet", e.Message, 1); } catch (Exception) { success = false; }
			}

			return success;
		}

		public static bool LogDotNetErrorMessage(string className, string methodName, string message)
		{
			return LogDotNetErrorMessage(className, methodName, message, 1);
		}
		#endregion
        /////////////////
        #region String Methods

        public static string GetValidString(string instr)
        {
            // Null becomes an empty string; any other value is returned unchanged.
            if (instr == null)
                return "";

            return instr;
        }
        #endregion
        /////////////////
        #region Helper Methods
        internal static string EnumToConst(System.Enum value)
        {
            // Looks up the enum member by name and returns its Description attribute text when it
            // has one, otherwise the member name: a member Foo marked [Description("bar")] gives
            // "bar", and an unmarked Foo gives "Foo".
            System.Reflection.FieldInfo fi = value.GetType().GetField(value.ToString());
            System.ComponentModel.DescriptionAttribute[] attributes =
                (System.ComponentModel.DescriptionAttribute[])fi.GetCustomAttributes(
                typeof(System.ComponentModel.DescriptionAttribute),
                false);

            if (attributes.Length > 0)
                return attributes[0].Description;
               
            return value.ToString();
        }

        internal static void DebugOutput(string message)
        {
        }

        internal static ICrmEntryGroup GetEntryGroup(string screenName) 
        {
            // These helpers forward to the metadata interface and need LoadCoreInterfaces to have
            // stored it.
            return _iCrmMetadata.GetScreen(screenName);
        }

        internal static ICrmGrid GetGrid(string listName) 
        {
            return _iCrmMetadata.GetGrid(listName);
        }

        internal static ICrmEntry CreateEntry(string fieldName) 
        { 
            return _iCrmMetadata.CreateEntry(fieldName);
        }

        internal static ICrmEntry CreateEntryType(string fieldName, EntryTypes type) 
        { 
            // The entry type enum is passed to the host as its integer value.
            return _iCrmMetadata.CreateEntryType(fieldName, (int)type);
        }

        internal static ICrmGridCol CreateGridCol(string fieldName) 
        { 
            return _iCrmMetadata.CreateGridCol(fieldName);
        }

        internal static ICrmGridCol CreateGridCol(string fieldName, EntryTypes type) 
        { 
            return _iCrmMetadata.CreateGridColType(fieldName, (int) type);
        }

        internal static ICrmTranslationFamily GetTranslationFamily(string aFamilyName)
        {
            return _iCrmMetadata.GetTranslationFamily(aFamilyName);
        }
        #endregion
        /////////////////
        #region Load Unload

        internal void LoadCoreInterfaces()
		{
			try
			{
				// Each interface is fetched in its own try so the log names the one that failed.
				// The first failure stops the rest, leaving the later fields as they were, and the
				// outer catch reports it on the page instead of throwing.
				LogDotNetMessage("LOADING MAIN INTERFACES");
				
				try
				{
					_iCrmMetadata = _iCrmWebPage.GetMetadata();
				}
				catch(Exception exGetMeta)
				{
					LogDotNetErrorMessage("CRMWrapper", "LoadCoreInterfaces", "Metadata load COM exception:" + exGetMeta.Message);
                    // Unlike the other three, the metadata error is built with a null caption.
                    throw new FensaTecException(null, "LoadMetadataError", exGetMeta);
				}

				try
				{
					_iCrmKeys = _iCrmWebPage.GetKeys();
				}
				catch(Exception exGetKeys)
				{
					LogDotNetErrorMessage("CRMWrapper", "LoadCoreInterfaces", "Keys load COM exception:" + exGetKeys.Message);
					throw new FensaTecException(Sage.Captions.sCap_DotNetErrors, "LoadKeysError", exGetKeys);
				}

				try
				{
					_iCrmUserSession = _iCrmWebPage.GetUserSession();
				}
				catch(Exception exGetUserSession)
				{
					LogDotNetErrorMessage("CRMWrapper", "LoadCoreInterfaces", "UserSession load COM exception:" + exGetUserSession.Message);
					throw new FensaTecException(Sage.Captions.sCap_DotNetErrors, "LoadUserSessionError", exGetUserSession);
				}

				try
				{
					_iCrmDispatch = _iCrmWebPage.GetDispatch();
				}
				catch(Exception exGetDispatch)
				{
					LogDotNetErrorMessage("CRMWrapper", "LoadCoreInterfaces", "Dispatch load COM exception:" + exGetDispatch.Message);
					throw new FensaTecException(Sage.Captions.sCap_DotNetErrors, "LoadDispatchError", exGetDispatch);
				}
			}
			catch(FensaTecException scEx)
			{
				AddError(scEx.Message);
			}
			catch(Exception e)
			{
				// Other exceptions are logged and not rethrown.
				LogDotNetErrorMessage("CRMWrapper", "LoadCoreInterfaces", e.Message);
				LogDotNetMessage("Load core interfaces:" + e.Message);
			}
		}

		internal void UnloadCoreInterfaces()
		{
			 // Releases the COM references of the four core interfaces. Each one is released only
			 // when it is set and is actually a COM object, so other implementations are left
			 // alone; errors are logged, not thrown.
			 LogDotNetMessage("Unloading Domain");

			LogDotNetMessage("NET - BASE RELEASE CORE INTERFACES");

			try
			{
				//release metadata and keys
				if (_iCrmMetadata != null)
				{
					if (System.Runtime.InteropServices.Marshal.IsComObject(_iCrmMetadata)) System.Runtime.InteropServices.Marshal.ReleaseComObject(_iCrmMetadata);
					LogDotNetMessage("Metadata Unload.");
				}

				if (_iCrmKeys != null)
				{
					if (System.Runtime.InteropServices.Marshal.IsComObject(_iCrmKeys)) System.Runtime.InteropServices.Marshal.ReleaseComObject(_iCrmKeys);
					LogDotNetMessage("Keys Unload.");
				}

				if (_iCrmUserSession != null)
				{
					if (System.Runtime.InteropServices.Marshal.IsComObject(_iCrmUserSession)) System.Runtime.InteropServices.Marshal.ReleaseComObject(_iCrmUserSession);
					LogDotNetMessage("UserSession Unload.");
				}

				if (_iCrmDispatch != null)
				{
					if (System.Runtime.InteropServices.Marshal.IsComObject(_iCrmDispatch)) System.Runtime.InteropServices.Marshal.ReleaseComObject(_iCrmDispatch);
					LogDotNetMessage("Dispatch Unload.");
				}
			}
			catch(Exception e)
			{
				LogDotNetErrorMessage("CRMWrapper", "UnloadCoreInterfaces", "NET - issue with Unloading interfaces:" + e.Message);
			}
		}

		internal void UnloadWebPage()
		{
			LogDotNetMessage("Unloading WebPage");
			// The web page is released separately from the core interfaces; ExecWebPageNew does
			// not call this, so the page stays usable for logging after a run.
			if (System.Runtime.InteropServices.Marshal.IsComObject(_iCrmWebPage)) System.Runtime.InteropServices.Marshal.ReleaseComObject(_iCrmWebPage);
		}
		#endregion
        /////////////////
        #region Methods
        //AddError
        internal static void AddError(string message)
        {
            // Adds the message to the host page's error list, so a web page must already be
            // stored.
            _iCrmWebPage.AddError(message);
        } 

		//ExecWebPage cutom assembly this is called from CRM
        public void ExecWebPageNew(string fullFileName, string callFunction)
        {
            // The trace collects step messages for the whole run, is written to the log once in
            // the finally block and is then disposed.
            BravaVia trace = new BravaVia();

            try
            {
                // Core interfaces are loaded first so that the later steps can reach the host; a
                // load failure is reported on the page but does not stop the run.
                LoadCoreInterfaces();

                trace.AddTrace("RunExternalMethod: " + fullFileName);

                Assembly assembly;

                //try to load the assembly
                try
                {
                    assembly = Assembly.LoadFile(fullFileName, null);
                }
                catch (Exception ae)
                {
                    CRMWrapper.LogDotNetErrorMessage("RunExternalMethod", "ExecWebPageNew",
                        "Exception loading custom assembly " + fullFileName + " " + ae.Message);
                    // Returning here still runs the finally block, so the trace is logged and the
                    // interfaces are released, but the GC.Collect at the end is skipped.
                    return;
                }

                trace.AddTrace("Got assembly: " + assembly.FullName);

                Type[] types = new Type[0];
                try
                {
                    // On a partial type load failure only the types that did load are kept.
                    types = assembly.GetTypes();
                }
                catch (ReflectionTypeLoadException reEx)
                {
                    foreach (Exception exc in reEx.LoaderExceptions)
                    {
                        // Handle exceptions
                        trace.AddTrace("Exception loading types from custom dll: " + exc.Message);
                    }
                    // Types holds null for each type that failed to load, so the nulls are
                    // filtered out before the search.
                    types = Array.FindAll(reEx.Types, delegate(Type t) { return t != null; });
                }

                bool funcFound = false;

                // The shared wrappers are created before the custom method runs so that page code
                // can use them.
                InitializeObjects();

                //try and find class AppFactory and method FensaTecEntryPoint
                if (types.Length > 0)
                {
                    // Only the first class whose full name ends with .AppFactory, compared
                    // ignoring case, and that has a public method named callFunction is used. For
                    // example, "My.Pages.appfactory" matches, but a class named AppFactory with no
                    // namespace does not, because its full name has no leading dot.
                    foreach (Type type in types)
                    {
                        if (funcFound)
                            break;

                        trace.AddTrace("Found type, Fullname: " + type.FullName);
                        trace.AddTrace("Base class: " + (type.BaseType != null ? type.BaseType.FullName : ""));
                        trace.AddTrace("Is Class: " + type.IsClass);
                        trace.AddTrace("Is AppFactory: " + Convert.ToString(type.FullName.EndsWith(".AppFactory",
                            StringComparison.CurrentCultureIgnoreCase)));

                        //look for the AppFactory and call FensaTecEntryPoint
                        if (type.FullName.EndsWith(".AppFactory", StringComparison.CurrentCultureIgnoreCase) &&
                            type.IsClass)
                        {
                            trace.AddTrace("AppFactory found");

                            MethodInfo method = type.GetMethod(callFunction);

                            if (method != null)
                            {
                                funcFound = true;

                                trace.AddTrace(callFunction + ": Method Found");

                                bool called = false;
                                // The single argument starts as null; when the method's parameter
                                // is ref or out, Invoke copies the assigned page back into
                                // objs[0], which is where it is read after the call.
                                object[] objs = new object[1];
                                FensaTec.WebObject.Web crmPage = null;
                                objs[0] = crmPage;

                                //call the method
                                try
                                {
                                    trace.AddTrace("Invoke Method: " + callFunction + " DLL: " + assembly.FullName);
                                    // The Type object is passed as the invocation target, and
                                    // reflection ignores the target for a static method.
                                    method.Invoke(type, objs);
                                    called = true;
                                }
                                catch (Exception me)
                                {
                                    // A failed invocation adds a page error and traces both
                                    // messages; no build is attempted because called stays false.
                                    AddError("Error invoking custom method:" + callFunction);

                                    if (me.InnerException != null)
                                        trace.AddTrace(me.InnerException.Message);

                                    trace.AddTrace(me.Message);
                                }

                                if (called)
                                {
                                    try
                                    {
                                        crmPage = objs[0] as FensaTec.WebObject.Web;
                                        // If objs[0] is not a Web page, crmPage is null and this
                                        // ToString call throws; the general catch below only logs
                                        // that, and the build step then fails and is traced.
                                        trace.AddTrace("After Invoke Method: " + crmPage.ToString());
                                    }
                                    catch (System.Runtime.InteropServices.COMException crmeEx)
                                    {
                                        AddError("COMException setting CRM objects : " + crmeEx.Message);
                                        trace.AddTrace("COMException setting CRM objects : " + crmeEx.Message);
                                        trace.AddTrace("Source:" + crmeEx.Source + ". Target:" + crmeEx.TargetSite + ". Type:" + crmeEx.GetType());

                                        if (crmeEx.InnerException != null)
                                            trace.AddTrace(crmeEx.InnerException.Message);
                                        // This break leaves the type loop and skips the build; the
                                        // SEH case does the same.
                                        break;
                                    }
                                    catch (System.Runtime.InteropServices.SEHException crmEx)
                                    {
                                        AddError("SEHException setting CRM objects : " + crmEx.Message);
                                        LogDotNetErrorMessage("RunExternalMethod", "ExecWebPageNew",
                                            "Source:" + crmEx.Source + ". Target:" + crmEx.TargetSite + ". Type:" + crmEx.GetType());

                                        if (crmEx.InnerException != null)
                                            AddError(crmEx.InnerException.Message);
                                        break;
                                    }
                                    catch (Exception crmEx)
                                    {
                                        LogDotNetErrorMessage("RunExternalMethod", "ExecWebPageNew", "Error After Invoke:" + crmEx.Message);
                                    }

                                    // PreBuildContents runs before BuildContents; framework
                                    // exceptions are shown on the page, while other exceptions are
                                    // only traced.
                                    try
                                    {
                                        //call build and out put method
                                        crmPage.PreBuildContents();
                                        crmPage.BuildContents();
                                    }
                                    catch (FensaTecException scEx)
                                    {
                                        AddError(scEx.Message);
                                        trace.AddTrace("Error building custom page:" + scEx.InnerException.Message);
                                    }
                                    catch (Exception e)
                                    {
                                        if (e.InnerException != null)
                                            trace.AddTrace("Error building custom page inner:" + e.InnerException.Message);
                                        
                                        trace.AddTrace("Error building custom page outer:" + e.Message);
                                    }
                                } //if called - run build and return html method

                                // The method has been found, so the loop ends whether or not the
                                // call succeeded.
                                break;
                            } //end: method found

                        } //end: if type is AppFactory
                    } //foreach type found

                    // Reported when no AppFactory class has the method; when the assembly yields
                    // no types at all, nothing is reported.
                    if (funcFound == false)
                        AddError("Method not found in dll (" + fullFileName + ") " + callFunction);
                } //if there are types - if no types - no exceptions            
            }
            catch (Exception ex)
            {
                // Anything that escapes the steps above is only traced, so ExecWebPageNew does not
                // throw from here.
                trace.AddTrace("ExecWebPage new outer:" + ex.Message);
                trace.AddTrace("ExecWebPage:" + ex.GetType());
                trace.AddTrace("ExecWebPage:" + ex.StackTrace);
            }
            finally
            {
                // Runs on every path out of the try, including the early return, so the trace is
                // logged and the core interfaces are released.
                LogDotNetMessage(trace.StackTrace);
                UnloadCoreInterfaces();
                trace.Dispose();
            }

            // Reached only when the try completes without the early return.
            GC.Collect();
        }
        #endregion
    } //end crm wrapper
} //end namespace
