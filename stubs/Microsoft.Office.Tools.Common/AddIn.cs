// Stand-in for the Office add-in runtime's base class (Microsoft.Office.Tools.AddIn): it raises the
// add-in's Startup and Shutdown events. Only the members the add-in calls.
using System;
using Microsoft.VisualStudio.Tools.Applications.Runtime;

namespace Microsoft.Office.Tools
{
    public class AddIn
    {
        private int fInitCount;
        public event EventHandler Startup;
        public event EventHandler Shutdown;

        public AddIn(IHostItemProvider hostItemProvider, IRuntimeServiceProvider runtimeServiceProvider, string primaryCookie, object container, string identifier)
        {
            HostItemProvider = hostItemProvider;
            RuntimeServiceProvider = runtimeServiceProvider;
            Identifier = identifier;
        }

        public IHostItemProvider HostItemProvider { get; }
        public IRuntimeServiceProvider RuntimeServiceProvider { get; }
        public string Identifier { get; }
        public bool IsInitializing { get { return fInitCount > 0; } }

        public void BeginInit() { fInitCount++; }
        public void EndInit() { fInitCount--; }
        public void OnStartup() { if (Startup != null) Startup(this, EventArgs.Empty); }
        public virtual void OnShutdown() { if (Shutdown != null) Shutdown(this, EventArgs.Empty); }
    }
}
