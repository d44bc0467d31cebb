/*
 * Builds Outlook menu entries on the explorer's "Menu Bar". A root item is a popup found by
 * caption, or created, under one top-level menu. A child is a button added to that popup and
 * recorded in the root's subMenus, so a later child with the same id replaces it. Children must be
 * built after their root and cannot be nested.
 */
using System;
using System.Collections.Generic;
using Outlook = Microsoft.Office.Interop.Outlook;
using CommandBars = Microsoft.Office.Core.CommandBars;
using CommandBar = Microsoft.Office.Core.CommandBar; //might be confused with a class in Redemption namespace!!!
using CommandBarControl = Microsoft.Office.Core.CommandBarControl;
using CommandBarControls = Microsoft.Office.Core.CommandBarControls;
using CommandBarButton = Microsoft.Office.Core.CommandBarButton;
using CommandBarControlClass = Microsoft.Office.Core.CommandBarControl; //cannot be used directly - implements several interfaces
using CommandBarPopup = Microsoft.Office.Core.CommandBarPopup;
using Sage.ExceptionHandling;

namespace Sage.CrmOtlPlugin
	{
	public class CrmTopMenuItem
		{
		public CommandBarPopup rootMenuItem;
		public CommandBarButton menuItem;
        public string id;
        public CrmTopMenuItemsList subMenus;

        /// <summary>
        /// True for roots, which never set menuItem, and also for a child whose root had no popup,
        /// because then menuItem stays null.
        /// </summary>
        public bool IsRoot { get { return menuItem == null; } }

		/// <summary>
		/// aPosition is a 1-based index into the menu bar's controls. If the explorer is null, only
		/// subMenus is set, and rootMenuItem and id stay null.
		/// </summary>
		public CrmTopMenuItem(CrmExplorer aExplorer, int aPosition, string aID, string aCaption)
			{
            subMenus = new CrmTopMenuItemsList();
			menuItem = null;
			CommandBarControls controls = null;
			if (aExplorer.explorer != null)
				{
                foreach (CommandBar bar in aExplorer.explorer.CommandBars)
					{
                    if (bar.Name.Equals("Menu Bar"))
						{
						controls = bar.Controls;
						break;
						}
					}
				if (controls == null)
					{
					throw new SageAdvException("Cannot locate top menu bar", "MJ1037", SageExceptionImportanceLevel.ilMajorError, false);
					}
                // A position equal to Count is accepted: with 5 controls, 5 works and 6 throws
                // MJ1038.
                if (controls.Count < aPosition)
                {
                    throw new SageAdvException("Cannot locate top menu bar item", "MJ1038", SageExceptionImportanceLevel.ilMajorError, false);
                }
                CommandBarControls menus = ((CommandBarPopup)controls[aPosition].Control).Controls;
                // Only popups are compared, and the first one with a matching caption is reused,
                // so building the same root again does not add a duplicate.
                foreach (CommandBarControl ctl in menus)
                {
                    CommandBarPopup item = ctl as CommandBarPopup;
                    if (item == null)
                    {
                        continue;
                    }
                    string str = item.Caption;
                    if (str == aCaption)
                    {
                        rootMenuItem = item;
                        break;
                    }
                }
                if (rootMenuItem == null)
                {
                    // Added at position 1 as a temporary control (last Add argument true), so
                    // Office does not keep it after the application closes.
                    rootMenuItem = (CommandBarPopup)(object)menus.Add(Microsoft.Office.Core.MsoControlType.msoControlPopup, 1, null, 1, true);
                }
                rootMenuItem.Caption = aCaption;
                id = aID;
                }
			}

        /// <summary>
        /// Creates a button under aRoot's popup. Passing an item that is already a child throws
        /// MJ1042.
        /// </summary>
        public CrmTopMenuItem(CrmTopMenuItem aRoot, string aID, string aCaption)
        {
            if (!aRoot.IsRoot)
            {
                throw new SageAdvException("Multiple submenus are not allowed", "MJ1042", SageExceptionImportanceLevel.ilMajorError, false);
            }
            subMenus = new CrmTopMenuItemsList();
            rootMenuItem = aRoot.rootMenuItem;
            // Any earlier child registered with the same id has its button deleted and is taken
            // out of the list before the new one is added.
            foreach (CrmTopMenuItem mnu in aRoot.subMenus)
            {
                if (mnu.id == aID)
                {
                    mnu.menuItem.Delete(false);
                    aRoot.subMenus.Remove(mnu);
                }
            }
            if (aRoot.rootMenuItem != null)
            {
                // Office control collections are 1-based. Here only popups with the same caption
                // are deleted; older buttons are removed only through the id match above.
                for (int i = 1; i <= aRoot.rootMenuItem.Controls.Count; i++)
                {
                    object aControl = aRoot.rootMenuItem.Controls[i];
                    if (aControl is CommandBarPopup)
                    {
                        CommandBarPopup mnu = (CommandBarPopup)aControl;
                        if (mnu.Caption == aCaption)
                        {
                            mnu.Delete(false);
                        }
                    }
                }
                // Inserted first in the popup and not temporary (last argument false), unlike the
                // root popup.
                menuItem = (CommandBarButton)(object)aRoot.rootMenuItem.Controls.Add(Microsoft.Office.Core.MsoControlType.msoControlButton, 1, null, 1, false);
                aRoot.subMenus.Add(this);
                menuItem.Caption = aCaption;
                id = aID;
            }
        }
		}
	}
