using System;
using Microsoft.Office.Interop.Outlook;
using Exception = System.Exception;
using Microsoft.Office.Core;
using Sage.ExceptionHandling;
using Sage.OtlSyncFramework;

namespace Sage.CrmOtlPlugin
{
	/// <summary>
	/// Wraps an Outlook explorer together with the plugin's toolbar and menu in it.
	/// </summary>
	public class CrmExplorer : SOSF_ConflictHeadersListListener
	{
		/// <summary>
		/// Assigned from outside this class; ExplorerSelectionChange dereferences it with no null
		/// check.
		/// </summary>
		public CrmCommandBar	crmCommandBar;		// Holds references to all command bars (toolbars) plus methods to manipulate it
		public CrmTopMenuItem	crmTopMenuRoot;		// Root menu item of our menu bar (created at the top MENU item)

		// The Explorer object referring to this explorer
		// Please note: in some situations this object can be wrong (garbage collection)
		// Thus you must never call object's methods if you do not know it is 100% right
		public Explorer explorer;

		/// <summary>
		/// Initializes a new instance of the CrmExplorer class for the specified explorer
		/// </summary>
		/// <param name="aExplorer">The Explorer object that refers to this explorer</param>
		public CrmExplorer(Explorer aExplorer)
		{
			// Reading Selection through this reference assumes the Explorer is still valid; see
			// the note on the field.
			explorer = aExplorer;
			// Registering in the constructor means onListCountChanged can fire as soon as the
			// object exists, before the toolbar and menu fields are set.
			SOSF_ConflictHeadersList.Instance().addListener(this);
		}

		#region *** PLUGIN MENU/TOOLBAR MANIPULATION

		/// <summary>
		/// Builds the plugin's toolbar and menu in this explorer, hooks their buttons to the plugin
		/// and follows the selection (to enable View/Add contact).
		/// </summary>
		public void Initialize()
		{
			CrmOutlookPlugin lPlugin = CrmOutlookPlugin.Instance();
			crmCommandBar = new CrmCommandBar("CRM", this);
			AddButton("FILEEMAIL", "FileEmail", lPlugin.FileEmailButtonClick);
			AddButton("BT_SYNC", "Sync", lPlugin.SyncButtonClick);
			AddButton("ADDCONTACT", "AddContact", lPlugin.AddContactButtonClick).button.Enabled = false;
			AddButton("VIEWCONTACT", "ViewContact", lPlugin.ViewContactButtonClick).button.Enabled = false;
			fViewConflictLogToolbarButton = AddButton("VIEWCONFLICTS", "ViewConflicts", lPlugin.ViewConflictsLog);

			crmTopMenuRoot = new CrmTopMenuItem(this, 1, "CRM", "CRM");
			// Each menu button goes on top of the ones before it, so they are added bottom up.
			AddMenuItem("SYNCINFORESET", "ResetSyncInfo", lPlugin.SyncInfoResetButtonClick);
			AddMenuItem("VIEWSKIPPED", "ViewSkippedItems", lPlugin.ViewSkippedItemsButtonClick);
			fViewColflictLogMenuItem = AddMenuItem("VIEWCONFLICTS", "ViewConflicts", lPlugin.ViewConflictsLog);
			AddMenuItem("SYNC", "Sync", lPlugin.SyncButtonClick);
			AddMenuItem("FILEEMAIL", "FileEmail", lPlugin.FileEmailButtonClick);

			SetViewConflictLogEnabled(SOSF_ConflictHeadersList.Instance().Count > 0);
			explorer.SelectionChange += new ExplorerEvents_10_SelectionChangeEventHandler(ExplorerSelectionChange);
		}

		private CrmButton AddButton(string aId, string aCaptionCode, _CommandBarButtonEvents_ClickEventHandler aHandler)
		{
			CrmButton lButton = new CrmButton(crmCommandBar.commandBar, aId, Sage.Utilities.Localization.BelneNia.GetTrans(aCaptionCode));
			lButton.button.Click += aHandler;
			crmCommandBar.buttons.Add(lButton);
			return lButton;
		}

		private CrmTopMenuItem AddMenuItem(string aId, string aCaptionCode, _CommandBarButtonEvents_ClickEventHandler aHandler)
		{
			CrmTopMenuItem lItem = new CrmTopMenuItem(crmTopMenuRoot, aId, Sage.Utilities.Localization.BelneNia.GetTrans(aCaptionCode));
			lItem.menuItem.Click += aHandler;
			return lItem;
		}

		
		// Keep track of local buttons/menus differently, as we may want those to be initially disabled, and only enable them on certain conditions (e.g. when there are conflicts)
		private CrmTopMenuItem	fViewColflictLogMenuItem		= null;
		/// <summary>
		/// Both fields may still be null when conflict counts change, which is why
		/// SetViewConflictLogEnabled checks each one.
		/// </summary>
		private CrmButton		fViewConflictLogToolbarButton	= null;                  

		/// <summary>
		/// Enables/disables View Conflicts Log button & menu item in the Sage toolbar/menu for this explorer
		/// </summary>
		/// <param name="aEnabled">To enable or to disable</param>
		public void SetViewConflictLogEnabled(bool aEnabled)
		{
			// Menu item and toolbar button are updated separately, so a missing one does not stop
			// the other from changing.
			if (fViewColflictLogMenuItem != null)
				fViewColflictLogMenuItem.menuItem.Enabled = aEnabled;
			if (fViewConflictLogToolbarButton != null)
				fViewConflictLogToolbarButton.button.Enabled = aEnabled;
		}
		#endregion

		/// <summary>
		/// Currently defaulted to handle selection change on Contacts pane ONLY
		/// </summary>
		protected void ExplorerSelectionChange()
		{
			// Default - disable both View and Add
			bool contactPaneSelected = false, selectionIsSageContact = false;

			// Is Contacts pane selected, and record is Contact record?
			if (explorer.Selection.Count == 1 && explorer.Selection[1] is ContactItem)
			{
				// Selection is 1-based COM, so Selection[1] is the only item when Count is 1; any
				// multi-selection leaves both buttons disabled.
				contactPaneSelected			= true;
				ContactItem selectedObj		= (ContactItem) explorer.Selection[1];

				// A fresh instance is created only to call IsSageContact on the selected contact.
				SOSF_IntegratedContact sageContact = new SOSF_IntegratedContact();
				selectionIsSageContact = sageContact.IsSageContact(selectedObj);
			}

			// Anyway either View(C) or Add(C) toolbar and [Sage] menu buttons will be always enabled when contact item selected
			CrmButton button;
			// A missing button returns null and is skipped; the two buttons are never enabled at
			// the same time.
			button = crmCommandBar.buttons.GetCrmButton("VIEWCONTACT");
			if (button != null)
				button.button.Enabled = (contactPaneSelected && selectionIsSageContact);

			button = crmCommandBar.buttons.GetCrmButton("ADDCONTACT");
			if (button != null) 
				button.button.Enabled = (contactPaneSelected && !selectionIsSageContact);
		}

		#region *** EXT_CONFLICT_HEADERS LISTENER INTERFACE IMPLEMENTATION

		/// <summary>
		/// Called by SOSF_ConflictHeadersList; the log is enabled only while at least one conflict
		/// header exists.
		/// </summary>
		public void onListCountChanged(SOSF_ConflictHeadersList aInstance)
		{
			// Errors are logged and swallowed, so a failure in one explorer does not reach the
			// list or other listeners.
			try
			{
				SetViewConflictLogEnabled(aInstance.Count > 0);
			}
			catch (Exception E)
			{
				CrmOutlookPlugin.Logger.HandleException("MJ1243", E);
			}
		}
		#endregion
	}
}
