using System;
using Sage.Utilities;
using Sage.ExceptionHandling;

namespace Sage.CrmOtlPlugin
{
	/// <summary>
	/// Managed wrapper for the Delphi Plugin
	/// </summary>
	public class CrmDelphiPlugin
	{
		/// <summary>
		/// Assigned once in the constructor and never replaced, so every wrapper call goes to the
		/// same COM instance.
		/// </summary>
		private crmoutlookplugin.IOutlookCRMPlugin fDelphiPlugin = null;

		public CrmDelphiPlugin()
		{
			// Creating the wrapper creates the COM object, so constructing this class fails if the
			// plugin is not registered.
			fDelphiPlugin = new crmoutlookplugin.OutlookCRMPluginClass();
		}

		/// <summary>
		/// Checks if Plugin COM object is initialized
		/// </summary>
		public bool OK()
		{
			// Callers should check OK() before relying on other calls, since the wrapper itself
			// does no readiness check.
			return fDelphiPlugin.OK();
		}

		/// <summary>
		/// Gets value of the given item from the plugin
		/// </summary>
		/// <param name="aPropertyName">Specified property name; see file "Items" for supported names</param>
		/// <returns>IF ok, property gets returned; if not, gives an empty string</returns>
		public string GetProperty(string aPropertyName)
		{
			// The COM result is passed through as is and may be null; use GetSafeProperty where a
			// null would break string handling.
			return fDelphiPlugin.GetProperty(aPropertyName);
		}
		
		/// <summary>
		/// Calls GetProperty() and makes sure no nulls are returned
		/// </summary>
		/// <param name="aPropertyName">Property to get</param>
		/// <returns>Property, or an emty string</returns>
		public string GetSafeProperty(string aPropertyName)
		{
			// A null from the plugin becomes an empty string, so callers cannot tell an unset
			// property from a blank one.
			string res = GetProperty(aPropertyName);
			if (res == null) res = "";
			return res;
		}	
		
		/// <summary>
		/// Thread-safe property setter; uses lock to avoid situations when unknown Delphi locks can come into play
		/// </summary>
		/// <param name="aName">Name of property</param>
		/// <param name="aValue">New value</param>
		public void SetProperty(string aName, string aValue)
		{
			// The lock is on this wrapper, so it serializes only calls made through this instance,
			// not other callers of the COM object.
			lock (this)
				fDelphiPlugin.SetProperty(aName, aValue);
		}

		/// <summary>
		/// Shows the progress window to the user
		/// </summary>
		/// <param name="aCurrentStage">Stage to write to the title</param>
		/// <param name="aStageProgress">Stage's progress; -1-start; 0-99; 100-done</param>
		/// <param name="aShowWindow">Whether or not to show the progress window</param>
		public void ShowProgress(string aCurrentStage, int aStageProgress, bool aShowWindow)
		{
			// Not locked, unlike the SID and conflict calls, so progress updates can run alongside
			// a locked call.
			fDelphiPlugin.ShowProgress(aCurrentStage, aStageProgress, aShowWindow);
		}

		/// <summary>
		/// Returns current session ID or an empty string if no session in progress
		/// </summary>
		/// <returns></returns>
		public string GetSID()
		{
			// An empty string means no session; callers such as FileEmailsToServer exit early on
			// it.
			lock(this)
				return fDelphiPlugin.GetSID();
		}
		
		/// <summary>
		/// Obtains a SID for synchronization only; the SID cannot be used for HTTP comms
		/// </summary>
		/// <returns></returns>
		public string GetNewSIDForSynchronization()
		{ 
			// This SID is for synchronization only and must not be passed to HTTP calls that need
			// a session SID.
			lock(this)
				return fDelphiPlugin.GetNewSIDForSync();
		}

		/// <summary>
		/// Tells the Delphi CrmPlugin to simply direct current session to provided URL
		/// </summary>
		/// <param name="aURL">Absolute URL to send the browser to</param>
		public void NavigateNew(string aURL)
		{
			// Not locked; the URL must be absolute, because it is handed straight to the plugin.
			fDelphiPlugin.NavigateNew(aURL);
		}

		/// <summary>
		/// Flags emails since given date/time as filed in CRM. Due to some very nasty date calculations, it is almost impossible
		/// to do all calculations within .NET, so very nasty parameter type was chosen
		/// 
		/// First IMPORTANT note: this method must be called within Outlook main thread, or TDateTime type is
		/// going to break up. Second VERY IMPORTANT note: TDateTime != System.DateTime, TDateTime is a 64 bit wide
		/// real value, with date part being an integer, and time part being a fraction. TDateTime = 0 corresponds
		/// to year 1899 epoch, higher numbers are added to the year, same as with DateTime. Thus TDateTime.Now is
		/// something around 37000 right now. To convert from System.DateTime to TDateTime, one should do the followiing:
		/// a) construct a new System.DateTime instance with value Jan 01, year F
		/// b) call AddDays() and pass (TDateTime - F)
		/// Likewise, to convert from TDateTime to System.DateTime, one should do the following:
		/// a) construct a new System.DateTime instance with value Jan 01, year F
		/// b) call AddTicks() and pass (TDateTime - F) * System.TimeSpan.Ticks.PerDay
		/// </summary>
		/// <param name="aStartDateTime"></param>
		public void FlagCrmEmails(double aStartDateTime)
		{
			// The value is a Delphi TDateTime, a day count with the time as a fraction, not a
			// System.DateTime; call this on the Outlook main thread.
			fDelphiPlugin.FlagCrmEmails(aStartDateTime);
		}

		/// <summary>
		/// Provides the plugin with one single piece of conflict data; use the method CreateConflictHeader() to create the header first
		/// </summary>
		/// <param name="aConflictID">Conflict header code</param>
		/// <param name="aFieldName">Field name where the conflict occurred</param>
		/// <param name="aOutlookValue">Value of the conflict field in Outlook or a special string symbolizing deletion</param>
		/// <param name="aSageValue">Value of the conflict field in Sage or a special string symbolizing deletion</param>
		/// <returns>New converted conflict ID</returns>
		public string AddConflictDetails(string aConflictID, string aFieldName, string aOutlookValue, string aSageValue)
		{
			// The plugin returns a new conflict ID; use the returned ID for later calls instead of
			// the one passed in.
			lock(this)
				return fDelphiPlugin.AddConflictDetails(aConflictID, aFieldName, aOutlookValue, aSageValue);
		}

		/// <summary>
		/// Creates a header instance of conflict data; must be called before AddConflictDetails can be used
		/// </summary>
		/// <param name="aItemType">Item type (corresponds to SOSF_SyncControlFields.ItemKindNames)</param>
		/// <param name="aConflictType">Conflict type (corresponds to SOSF_ConflictTypes)</param>
		/// <param name="aSageModificationDate">Sage Modification Date</param>
		/// <param name="aOTLModificationDate">Outlook Modification Date</param> 
		/// <param name="aModifiedBy">Who last modified the item</param>
		/// <param name="aSageID">Item ID or -1 for new or 0 for deleted</param>
		/// <param name="aOTLID">Item UID or "" for new or "DELETED" for deleted!</param>
		/// <param name="aDescription">Conflict description (e.g. Subject/Last name/First name/Company name)</param>
		/// <param name="aConflictResolvingMode">Action to be performed with record conflict (corresponds to ConflictResolutionKind)</param>
		/// <returns>New created conflict header ID</returns>		
		public string CreateConflictHeader(int aItemType, int aConflictType, double aSageModificationDate, double aOTLModificationDate, 
			string aModifiedBy, string aSageID, string aOTLID, string aDescription, int aConflictResolvingMode)
		{
			// Must run before AddConflictDetails; the returned header ID is the aConflictID that
			// AddConflictDetails expects.
			lock(this)
				return fDelphiPlugin.CreateConflictHeader(aItemType, aConflictType, aSageModificationDate, aOTLModificationDate, aModifiedBy, aSageID, aOTLID, aDescription, aConflictResolvingMode);
		}

		/// <summary>
		/// Locked like the other sync-info calls, so a reset cannot interleave with conflict header
		/// or detail creation through this wrapper.
		/// </summary>
		public void SyncInfoReset()
		{
			lock(this)
				fDelphiPlugin.SyncInfoReset();
		}

		/// <summary>
		/// Shows a message based in parameters provided. Countrapart of ShowMessage in SageUtilities (C# class)
		/// </summary>
		/// <param name="aMsg">Message to show</param>
		/// <param name="aDlgType">Type of message (comes from mtXXXXX constants III 1.0 spec)</param>
		/// <param name="aButtons">Shown buttons (use bmXXX constants from III 1.0 spec)</param>
		/// <param name="aDefaultButton">Default button index (use bmXXX constants from III 1.0 spec)</param>
		/// <returns>Code of the button selected by user (or -1 if error occur; -2 if Cancel is pressed)</returns>
		public int ShowMessage(string aMsg, int aDlgType, int aButtons, int aDefaultButton)
		{
			// A return of -1 means an error and -2 means Cancel; any other value is the code of
			// the chosen button.
			return fDelphiPlugin.ShowMessage(aMsg, aDlgType, aButtons, aDefaultButton);
		}
	
		/// <summary>
		/// Returns translated caption for a given string code.
		/// </summary>
		/// <param name="aCaptCode">Code of the caption</param>
		/// <returns>Caption in current language</returns>
		public string Translate(string aCaptCode)
		{
			return fDelphiPlugin.Translate(aCaptCode);
		}
	}
}
