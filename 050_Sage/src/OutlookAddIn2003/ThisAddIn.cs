/*
 * Connects the add-in to its Outlook host and starts the CRM plugin. The constructor keeps the
 * runtime service provider. Initialize uses it to get the host item and cached data providers,
 * fetch the Outlook Application object, register this instance in Globals and open a BeginInit.
 * FinishInitialization attaches the Startup and Shutdown handlers and runs OnStartup, and
 * InitializeDataBindings closes the initialization with EndInit. The Startup handler reads
 * Application, so Initialize must run before FinishInitialization.
 */
using System;
using System.Windows.Forms;
using Outlook = Microsoft.Office.Interop.Outlook;
using Sage.CrmOtlPlugin;
using Sage.Utilities;

namespace OutlookAddIn2003
{
  [global::Microsoft.VisualStudio.Tools.Applications.Runtime.StartupObjectAttribute(0)]
  [System.Security.Permissions.PermissionSet(System.Security.Permissions.SecurityAction.Demand, Name = "FullTrust")]
  [global::System.Runtime.InteropServices.ComVisibleAttribute(false)]
  public sealed partial class ThisAddIn : Microsoft.Office.Tools.AddIn, Microsoft.VisualStudio.Tools.Applications.Runtime.IStartup
  {
    [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Never)]
    private global::Microsoft.VisualStudio.Tools.Applications.Runtime.IRuntimeServiceProvider RuntimeCallback;
    [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Never)]
    private global::Microsoft.VisualStudio.Tools.Applications.Runtime.IHostItemProvider HostItemHost;
    [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Never)]
    private global::Microsoft.VisualStudio.Tools.Applications.Runtime.ICachedDataProvider DataHost;

    [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
    [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Never)]
    public ThisAddIn(global::Microsoft.VisualStudio.Tools.Applications.Runtime.IRuntimeServiceProvider RuntimeCallback) : 
        base(((global::Microsoft.VisualStudio.Tools.Applications.Runtime.IHostItemProvider)(RuntimeCallback.GetService(typeof(global::Microsoft.VisualStudio.Tools.Applications.Runtime.IHostItemProvider)))), RuntimeCallback, "AddIn", null, "ThisAddIn")
    {
      // Kept so that Initialize can ask it for services again; the base constructor has already
      // used it once to get the host item provider.
      this.RuntimeCallback = RuntimeCallback;
    }

    [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
    [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Never)]
    public void Initialize()
    {
      // Both providers come from the same callback stored by the constructor; DataHost may come
      // back null, which InitializeCachedData checks before using it.
      this.HostItemHost = ((global::Microsoft.VisualStudio.Tools.Applications.Runtime.IHostItemProvider)(this.RuntimeCallback.GetService(typeof(global::Microsoft.VisualStudio.Tools.Applications.Runtime.IHostItemProvider))));
      this.DataHost = ((global::Microsoft.VisualStudio.Tools.Applications.Runtime.ICachedDataProvider)(this.RuntimeCallback.GetService(typeof(global::Microsoft.VisualStudio.Tools.Applications.Runtime.ICachedDataProvider))));
      object hostObject = null;
      // Asks the host for its object named Application; the result is cast directly, so anything
      // other than an Outlook Application makes the cast throw.
      this.HostItemHost.GetHostObject("Microsoft.Office.Interop.Outlook.Application", "Application", out hostObject);
      this.Application = ((Microsoft.Office.Interop.Outlook.Application)(hostObject));
      // Globals accepts only one assignment, so running Initialize a second time on any instance
      // throws NotSupportedException at this point.
      global::OutlookAddIn2003.Globals.ThisAddIn = this;
      global::System.Windows.Forms.Application.EnableVisualStyles();
      this.InitializeCachedData();
      this.InitializeControls();
      this.InitializeComponents();
      this.InitializeData();
      // This BeginInit is paired with the EndInit reached through InitializeDataBindings, so both
      // entry points have to be called for initialization to be closed.
      this.BeginInitialization();
    }

    [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
    [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Never)]
    public void FinishInitialization()
    {
      // InternalStartup attaches the Startup and Shutdown handlers, so it has to run before
      // OnStartup for ThisAddIn_Startup to be reached.
      this.InternalStartup();
      this.OnStartup();
    }

    [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
    [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Never)]
    public void InitializeDataBindings()
    {
      this.BindToData();
      this.EndInitialization();
    }

    [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
    [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Never)]
    public override void OnShutdown()
    {
      base.OnShutdown();
    }

    [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
    [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Never)]
    private void InitializeCachedData()
    {
      // With no cached data provider there is nothing to fill and the method returns early;
      // otherwise members are filled only once the provider reports its cache as initialized.
      if ((this.DataHost == null))
      {
        return;
      }
      if (this.DataHost.IsCacheInitialized)
      {
        this.DataHost.FillCachedData(this);
      }
    }

    [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
    [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Never)]
    private void InitializeData()
    {
    }

    [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
    [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Never)]
    private void BindToData()
    {
    }
    [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
    [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
    private void StartCaching(string MemberName)
    {
      this.DataHost.StartCaching(this, MemberName);
    }

    [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
    [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
    private void StopCaching(string MemberName)
    {
      this.DataHost.StopCaching(this, MemberName);
    }

    [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
    [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
    private bool IsCached(string MemberName)
    {
      return this.DataHost.IsCached(this, MemberName);
    }

    [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
    [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Never)]
    private void BeginInitialization()
    {
      this.BeginInit();
    }

    [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
    [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Never)]
    private void EndInitialization()
    {
      this.EndInit();
    }

    [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
    [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Never)]
    private void InitializeControls()
    {
    }

    [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
    [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Never)]
    private void InitializeComponents()
    {
    }

    [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
    [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
    private bool NeedsFill(string MemberName)
    {
      return this.DataHost.NeedsFill(this, MemberName);
    }
  }

  [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
  internal sealed class Globals
  {
    private static ThisAddIn _ThisAddIn;

    internal static ThisAddIn ThisAddIn
    {
      get
      {
        return Globals._ThisAddIn;
      }
      set
      {
        // The first assignment is stored only while the field is still null, and any later one
        // throws, so a single add-in instance is shared through Globals.
        if ((Globals._ThisAddIn == null))
        {
          Globals._ThisAddIn = value;
          return;
        }
        throw new System.NotSupportedException();
      }
    }
  }
}

namespace OutlookAddIn2003
{
  partial class ThisAddIn
  {
    /// <summary>
    /// Outlook Application object set by Initialize and read by ThisAddIn_Startup to check for an
    /// explorer and to start the plugin.
    /// </summary>
    internal Microsoft.Office.Interop.Outlook.Application Application;

    /// <summary>
    /// Holds the plugin instance once startup succeeds; it stays null when there is no active
    /// explorer or when initialization throws.
    /// </summary>
    private Sage.CrmOtlPlugin.CrmOutlookPlugin fCrmOutlookPlugin;
    private object missing = System.Type.Missing;

    private void ThisAddIn_Startup(object aSender, EventArgs aEventArgs)
    {
      try
      {
        // The plugin is set up only when Outlook has an active explorer window; without one the
        // add-in still loads but the plugin is never initialized.
        if(Application.ActiveExplorer() != null)
        {
          // The static Initialize call, given the Outlook 2003 version flag and this Application,
          // runs before Instance is read into the field.
          CrmOutlookPlugin.Initialize(SageOtlVersion.ov2003, Application);
          fCrmOutlookPlugin = CrmOutlookPlugin.Instance();
        }
      }
      catch (Exception e)
      {
        // Any failure is shown to the user in a message box instead of propagating, so Outlook
        // keeps running with the plugin field left unset.
        System.Windows.Forms.MessageBox.Show("Exception during initialization of CRM Outlook Plugin:\n" +
          e.Message + "\n" +
          "Please restart Outlook or contact your system administrator");
      }
    }

    private void ThisAddIn_Shutdown(object aSender, EventArgs aEventArgs)
    {
    }

    #region Code generated by the Visual Studio Tools for Office Designer
    /// <summary>
    /// Required method for Designer support - do not modify
    /// the contents of this method with the code editor.
    /// </summary>
    private void InternalStartup()
    {
      // The handlers are attached here and not in the constructor, so they exist only after
      // FinishInitialization has called this method.
      this.Startup += new System.EventHandler(ThisAddIn_Startup);
      this.Shutdown += new System.EventHandler(ThisAddIn_Shutdown);
    }
    #endregion
  }
}
