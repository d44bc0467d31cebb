/*
 * Restores and saves each form's size and position under a current-user registry key, gives the
 * form a branding icon and fixed window buttons, and attaches context help to its controls.
 * setUpForm calls loadFormSizeAndPos, which records the form in theForm through addContextHelp,
 * and saveForm later writes the geometry back and clears theForm. When help is requested on a
 * control, the text is looked up by "FormName:ControlName" in a help file, passed through
 * TerminologyManager and shown at the mouse position. Help lookups use the name of the form most
 * recently set up.
 */
using System;
using System.Windows.Forms;
using System.Drawing;
using System.IO;
using System.Reflection;
using Microsoft.Win32;
using BravoRo;

using ValmeVex.Utility;
using ValmeVex.Branding;
using IAHelp;

namespace IAForms
{
public class IAForms
{
    /// <summary>
    /// Set by addContextHelp and cleared by saveForm; helpRequested builds its lookup key from this
    /// form's Name.
    /// </summary>
    public System.Windows.Forms.Form theForm;
    public IAHelp.IAHelp contextHelp;

    public IAForms()
    {
        contextHelp = new IAHelp.IAHelp();
    }

    public void setUpForm(Form frm, string txt, bool sizeable)
    {
        // The border style set below is what saveForm checks when deciding whether to store width
        // and height.
        loadFormSizeAndPos(frm, sizeable);

        if (sizeable == true)
            frm.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Sizable;
        else
            frm.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
    }


    /// <summary>
    /// Returns true when at least one stored width, height, top or left value was applied.
    /// </summary>
    public bool loadFormSizeAndPos(Form frm, bool sizeable)
    {
        int result;
        bool found = false;

        Rectangle screen = Screen.GetBounds(new Point(0, 0));

        frm.StartPosition = FormStartPosition.Manual;

        Assembly brandingAssembly;
        Stream strm;

        string ns;

        RegistryKey regKey;

        // A missing key is created, so the reads below return the -1 default instead of failing on
        // a null key.
        regKey = Registry.CurrentUser.OpenSubKey(@"Software\BridaTix\Excel Edition\4.0\Forms");
        if (regKey == null)
            regKey = Registry.CurrentUser.CreateSubKey(@"Software\BridaTix\Excel Edition\4.0\Forms");
        // Stored width and height are applied only to sizeable forms at 96 DPI, so other forms
        // keep their designed size.
        if (sizeable == true && frm.CreateGraphics().DpiX == 96)
        {
            result = (int)regKey.GetValue(frm.Name + "_Width", -1);
            if (result != -1)
            {
                frm.Width = result;
                found = true;
            }
            result = (int)regKey.GetValue(frm.Name + "_Height", -1);
            if (result != -1)
            {
                frm.Height = result;
                found = true;
            }
        }
        result = (int)regKey.GetValue(frm.Name + "_Top", -1);
        if (result != -1)
        {
            frm.Top = result;
            found = true;
        }
        else
        {
            // With no stored top, the form is centred vertically on the screen containing point
            // (0,0): a 768-pixel screen and a 300-pixel form give Top 234.
            frm.Top = (screen.Height - frm.Height) / 2;
        }
        result = (int)regKey.GetValue(frm.Name + "_Left", -1);
        if (result != -1)
        {
            frm.Left = result;
            found = true;
        }
        else
        {
            // The same centring applies horizontally: a 1024-pixel screen and a 400-pixel form
            // give Left 312.
            frm.Left = (screen.Width - frm.Width) / 2;
        }
        brandingAssembly = BrandingManager.GetBrandingAssembly();
        ns = "IABranding.Images";
        // If the icon resource is missing or empty, or cannot be loaded as an icon, the form keeps
        // its current icon.
        strm = brandingAssembly.GetManifestResourceStream(ns + ".FormIcon.ico");
        if (strm != null)
        {
            if (strm.Length > 0)
            {
                try
                {
                    frm.Icon = new Icon(strm);
                }
                catch { }
            }
        }
        frm.MinimizeBox = false;
        frm.MaximizeBox = false;
        frm.HelpButton = true;
        frm.SizeGripStyle = SizeGripStyle.Hide;
        frm.TopMost = true;
        addContextHelp(frm);
        return found;
    }

    /// <summary>
    /// Returns the same icon resource stream, or null when the resource is absent.
    /// </summary>
    public Stream formIcon()
    {

        Assembly brandingAssembly = BrandingManager.GetBrandingAssembly();
        Stream strm;
        string ns = "IABranding.Images";
        strm = brandingAssembly.GetManifestResourceStream(ns + ".FormIcon.ico");
        return strm;
    }

    public void saveForm(Form frm)
    {
        RegistryKey regKey;

        // The key is opened for writing and is expected to exist already, since loadFormSizeAndPos
        // creates it.
        regKey = Registry.CurrentUser.OpenSubKey(@"Software\BridaTix\Excel Edition\4.0\Forms", true);
        // Size is stored only for sizeable forms, matching the check used when the values are
        // loaded.
        if (frm.FormBorderStyle == FormBorderStyle.Sizable)
        {
            regKey.SetValue(frm.Name + "_Width", frm.Width);
            regKey.SetValue(frm.Name + "_Height", frm.Height);
        }
        regKey.SetValue(frm.Name + "_Top", frm.Top);
        regKey.SetValue(frm.Name + "_Left", frm.Left);
        theForm = null;
    }

    private void addContextHelp(Form frm)
    {
        theForm = frm;
        for (int i = 0; i < frm.Controls.Count; i++)
        {
            addHandlers(frm.Controls[i]);
        }
    }
    /// <summary>
    /// Recurses through child controls so that controls inside panels or group boxes also get the
    /// handler.
    /// </summary>
    private void addHandlers(Control aControl)
    {
        bool ok = isValidControlForHelp(aControl);
        if (ok)
            aControl.HelpRequested += new HelpEventHandler(helpRequested);
        for (int i = 0; i < aControl.Controls.Count; i++)
        {
            Control theControl = aControl.Controls[i];
            addHandlers(theControl);
        }
    }
    /// <summary>
    /// Types are compared exactly, so classes derived from these controls do not qualify.
    /// </summary>
    private bool isValidControlForHelp(Control aControl)
    {
        bool result = false;
        if (aControl.GetType() == typeof(TextBox)) result = true;
        if (aControl.GetType() == typeof(TreeView)) result = true;
        if (aControl.GetType() == typeof(ListView)) result = true;
        if (aControl.GetType() == typeof(Button)) result = true;
        if (aControl.GetType() == typeof(ListBox)) result = true;
        if (aControl.GetType() == typeof(ComboBox)) result = true;
        if (aControl.GetType() == typeof(CheckBox)) result = true;
        if (aControl.GetType() == typeof(RadioButton)) result = true;
        if (aControl.GetType() == typeof(BravoRo.BravoRo)) result = true;
        return result;
    }

    /// <summary>
    /// Returns the help text for a "Form:Control" key, or the key itself when no matching entry is
    /// found.
    /// </summary>
    private string getMessage(String forObject)
    {
        String theMessage = forObject;
        RegistryKey regKey;

        regKey = Registry.LocalMachine.OpenSubKey(@"Software\BridaTix\Excel Edition\4.0");
        // The help file is cHelp.txt in the folder named by InstalledProduct, and a trailing
        // backslash is added when it is missing.
        String helpFile = (String)regKey.GetValue("InstalledProduct", "");
        if (!helpFile.EndsWith(@"\")) helpFile += @"\";
        helpFile += "cHelp.txt";

        if (File.Exists(helpFile))
        {
            StreamReader sr = File.OpenText(helpFile);

            String input = sr.ReadLine();
            if (input != null) input = input.Trim();
            try
            {
                // Lines starting with # are skipped. An entry such as "Main:btnOk~Save`Close"
                // yields "Save\nClose", and lines with more than one ~ are ignored.
                while (input != null)
                {
                    if (!input.StartsWith("#"))
                    {
                        if (input.StartsWith(forObject + "~"))
                        {
                            String[] terms = input.Split('~');
                            int upper = terms.GetUpperBound(0);
                            if (upper == 1)
                            {
                                String aMessage = terms[1];
                                terms = aMessage.Split('`');
                                upper = terms.GetUpperBound(0);
                                String x = "";
                                for (int i = 0; i <= upper; i++)
                                {
                                    x += terms[i];
                                    if (i < upper)
                                        x += "\n";
                                }
                                theMessage = x;
                                sr.Close();
                                return theMessage;
                            }
                        }
                    }
                    input = sr.ReadLine();
                }
            }
            catch { }
            sr.Close();
        }

        // This is reached only when no entry was found, so the unresolved key is copied to the
        // clipboard.
        System.Windows.Forms.Clipboard.SetDataObject(theMessage);
        return theMessage;
    }

    private void helpRequested(Object sender, HelpEventArgs hlpevent)
    {

        String msgID = getMessage(theForm.Name + ":" + ((Control)sender).Name);
        if (msgID != "")
        {
            // Newlines are turned back into ` for the TerminologyManager lookup (its file holds one
            // text a line), then into newlines again, the line break showHelp splits on.
            msgID = msgID.Replace("\n", "`");
            msgID = TerminologyManager._MSG_(TerminologyManager.TextType.BLANK, msgID);
            msgID = msgID.Replace("`", "\n");
            // The popup is placed at the screen position where help was requested.
            contextHelp.showHelp(hlpevent.MousePos.X, hlpevent.MousePos.Y, msgID);
        }


    }
}
}
