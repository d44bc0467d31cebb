/*
 * Wraps Outlook explorer command bars for the add-in. CrmTopMenuItem finds or creates a popup
 * under an entry of the "Menu Bar" command bar. Given such a root, it instead adds a button to it
 * and records the button in the root's subMenus, so a later item with the same id replaces it.
 * CrmExplorer bundles an Outlook Explorer with its command bar and menu root. CrmExplorersList
 * looks these up by Explorer and sets a button caption across all of them, and CrmCommandBar finds
 * or adds a command bar by name.
 */
using System;
using System.Windows.Forms;
using System.Collections.Generic;
using Microsoft.Office.Interop.Outlook;
using Microsoft.Office.Core;
using TorviZo;
using Sage.ExceptionHandling;

namespace OutlookAddIn
{
	public class CrmTopMenuItem
	{
		public CommandBarPopup			rootMenuItem;
		public CommandBarButton			menuItem;
		public string					id;
		public CrmTopMenuItemList		subMenus;

		/// <summary>
		/// The first constructor leaves menuItem null, making a root; the submenu constructor
		/// always assigns a button.
		/// </summary>
		public bool						IsRoot {get {return menuItem == null;}}

		public CrmTopMenuItem(
			CrmExplorer aExplorer,
			int			aPosition,
			string		aID,
			string		aCaption)
		{
			CommandBars			otCommandBars = aExplorer.explorer.CommandBars;
			CommandBarControls	otTopMenu = null;
			CommandBarControls	otFileMenu;
			String				caption;

			subMenus = new CrmTopMenuItemList();
			menuItem = null;

			foreach (CommandBar cb in otCommandBars)
			{
				if (cb.Name.Equals("Menu Bar"))
				{
					otTopMenu = cb.Controls;
					break;
				}
			}
			if (otTopMenu == null)
			{
				throw new SageAdvException("Cannot locate top menu bar", "MJ1037", SageExceptionImportanceLevel.ilMajorError, false);
			}
			// aPosition is a 1-based index into the Office controls collection; with 3 top
			// entries, position 4 throws MJ1038.
			if (otTopMenu.Count < aPosition)
			{
				throw new SageAdvException("Cannot locate top menu bar item", "MJ1038", SageExceptionImportanceLevel.ilMajorError, false);
			}
			otFileMenu = ((CommandBarPopup)otTopMenu[aPosition].Control).Controls;
			
			// Only popups under this menu item are compared; plain buttons among them are skipped.
			foreach (CommandBarControl ctl in otFileMenu)
			{
				CommandBarPopup mi = ctl as CommandBarPopup;
				if (mi == null) continue;
				caption = mi.Caption;
				
				if (caption == aCaption)
				{
					rootMenuItem = mi;
					break;
				}
			}
			// When no popup with this caption exists, one is created at position 1 inside the menu
			// found at aPosition.
			if (rootMenuItem == null)
			{
				// The last argument false makes the popup non-temporary, so it persists beyond the
				// session.
				rootMenuItem = (CommandBarPopup)otFileMenu.Add(
					MsoControlType.msoControlPopup,
					1, null, 1, false);
			}
			rootMenuItem.Caption = aCaption;
			id = aID;
		}

		public CrmTopMenuItem(
			CrmTopMenuItem	aRoot,
			string			aID,
			string			aCaption)
		{
			// Only a root can hold buttons, so passing a submenu as aRoot throws MJ1042.
			if (!aRoot.IsRoot)
			{
				throw new SageAdvException("Multiple submenus are not allowed", "MJ1042", SageExceptionImportanceLevel.ilMajorError, false);
			}
			subMenus = new CrmTopMenuItemList();

			rootMenuItem = aRoot.rootMenuItem;
			
			// An existing submenu with the same id is deleted from the bar and dropped from the
			// root's list before the new one is added.
			foreach (CrmTopMenuItem subItem in aRoot.subMenus)
			{
				if (subItem.id == aID)
				{
					subItem.menuItem.Delete(false);
					aRoot.subMenus.Remove(subItem);
				}
			}

			// Popups under the root with the same caption are deleted as well.
			for (int index=1; index<=aRoot.rootMenuItem.Controls.Count; index++)
			{
				object item = aRoot.rootMenuItem.Controls[index];
				if (item is CommandBarPopup)
				{
					CommandBarPopup popup = (CommandBarPopup)item;
					if (popup.Caption == aCaption)
					{
						popup.Delete(false);
					}
				}
			}

			// Each new button is inserted before position 1, so adding A and then B shows B above
			// A.
			menuItem = (CommandBarButton)aRoot.rootMenuItem.Controls.Add(
				MsoControlType.msoControlButton,
				1, null, 1, false);
			aRoot.subMenus.Add(this);
			menuItem.Caption = aCaption;
			id = aID;
		}
	}

	public class CrmExplorersList : List<CrmExplorer>
	{
		public Explorers PhysicalExplorers = null;
		
		/// <summary>
		/// Matches by comparing the wrapped Explorer with ==; IndexOf returns -1 and GetCrmExplorer
		/// null when nothing matches.
		/// </summary>
		public virtual bool Contains(Explorer aExplorer)
		{
			bool result = false;
			foreach (CrmExplorer ce in this)
			{
				if (ce.explorer == aExplorer)
				{
					result = true;
					break;
				}
			}
			return result;
		}
		
		public virtual int IndexOf(Explorer aExplorer)
		{
			int result = -1;
			for (int index=0; index<Count; index++)
			{
				CrmExplorer ce = this[index];
				if (ce.explorer == aExplorer)
				{
					result = index;
					break;
				}
			}
			return result;
		}
		
		public CrmExplorer GetCrmExplorer(Explorer aExplorer)
		{
			int index = IndexOf(aExplorer);
			if (index < 0)
			{
				return null;
			}
			return this[index];
		}
		
		public void SetButtonCaption(string	aButtonID, string aCaption)
		{
			foreach (CrmExplorer ce in this)
			{
				// Explorers whose command bar has no button with this id are skipped.
				CrmButton cb = ce.crmCommandBar.buttons.GetCrmButton(aButtonID);
				if (cb != null)
				{
					cb.button.Caption = aCaption;
				}
			}
		}
	}
	
	public class CrmExplorer
	{
		public CrmCommandBar	crmCommandBar = null;
		public CrmTopMenuItem	crmTopMenuRoot = null;
		public Explorer			explorer;
		
		public CrmExplorer(Explorer aExplorer)
		{
			explorer = aExplorer;
		}
	}

	public class CrmCommandBar
	{
		public CommandBar commandBar = null;
		public CrmButtonsList buttons = new CrmButtonsList();

		public CrmCommandBar(string aName, CrmExplorer aExplorer)
		{
			foreach (CommandBar cb in aExplorer.explorer.CommandBars)
			{
				if (cb.Name.Equals(aName))
				{
					commandBar = cb;
					break;
				}
			}
			if (commandBar == null)
			{
				// Type.Missing leaves the position, menu-bar and temporary options at the Office
				// defaults.
				commandBar = aExplorer.explorer.CommandBars.Add(aName, Type.Missing, Type.Missing, Type.Missing);
			}
		}
	}
}
