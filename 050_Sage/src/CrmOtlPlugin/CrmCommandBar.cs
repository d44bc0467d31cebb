/*
 * Finds the explorer's command bar with exactly the given name, or adds one with that name when
 * none exists, and holds it with an initially empty button list.
 */
using System;
using Microsoft.Office.Core;
using Microsoft.Office.Interop;
using Microsoft.Office.Tools;

namespace Sage.CrmOtlPlugin
{
    public class CrmCommandBar
    {
        public CommandBar commandBar;
        public CrmButtonsList buttons = new CrmButtonsList();

        public CrmCommandBar(string aName, CrmExplorer aExplorer)
        {
            commandBar = null;
            foreach (CommandBar ocommandBar in aExplorer.explorer.CommandBars)
            {
                if (ocommandBar.Name.Equals(aName))
                {
                    commandBar = ocommandBar;
                    break;
                }
            }
            // Reached only when no existing bar's Name matched aName.
            if (commandBar == null)
            {
                commandBar = aExplorer.explorer.CommandBars.Add(aName, Type.Missing, Type.Missing, Type.Missing);
            }
        }
    }
}
