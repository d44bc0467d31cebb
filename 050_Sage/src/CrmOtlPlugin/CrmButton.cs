/*
 * Binds an id to an Office command bar button, reusing the first button on the bar whose caption
 * matches exactly or adding a new caption-only button when none does.
 */
using System;
using Microsoft.Office.Interop;
using Microsoft.Office.Core;
using System.Reflection;


namespace Sage.CrmOtlPlugin
{
    public class CrmButton
    {
        public readonly string id;
        public CommandBarButton button;

        public CrmButton(CommandBar aCommandBar, string aId, string aCaption)
        {
            id = aId;
            button = GetButton(aCaption, aCommandBar);
        }

        /// <summary>
        /// Any match is cast to CommandBarButton. Whether the button was found or added, its style,
        /// caption and tag are rewritten, and the tag gets a new GUID on every call, so two calls
        /// never leave the same tag.
        /// </summary>
        public static CommandBarButton GetButton(string aButtonCaption, CommandBar aCommandBar)
        {
            CommandBarButton lbutton = null;
            foreach (CommandBarControl lControl in aCommandBar.Controls)
            {
                if (lControl.Caption.Equals(aButtonCaption))
                {
                    lbutton = (CommandBarButton)lControl;
                    break;
                }
            }
            if (lbutton == null)
            {
                lbutton = (CommandBarButton)aCommandBar.Controls.Add(MsoControlType.msoControlButton, Type.Missing, Type.Missing, Type.Missing, Type.Missing);
            }
            lbutton.Style = MsoButtonStyle.msoButtonCaption;
            lbutton.Caption = aButtonCaption;
            lbutton.Tag = aButtonCaption + Guid.NewGuid();
            return lbutton;
        }
    }
}
