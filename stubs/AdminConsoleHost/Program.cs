// Stand-in for the admin console's part in hosting an online-payment provider plugin: it loads the
// plugin assembly, creates the plugin's property page as the console does, gives it the stored
// settings (XML), shows the page, and stores the settings again when the page reported a change.
//   AdminConsoleHost <plugin.dll> <settings.xml> [--close-after SECONDS]
using System;
using System.IO;
using System.Reflection;
using System.Windows.Forms;
using Sage.MMSAdmin.Extensibility;

namespace AdminConsoleHost
{
    public static class Program
    {
        /// <summary>The property page of the first payment-provider plugin in the assembly.</summary>
        public static BasePropertyForm OpenPropertyPage(string pluginPath, PageIsDirtyCallback dirty, out ISAAOnlinePaymentProviderPlugin plugin)
        {
            plugin = null;
            foreach (Type t in Assembly.LoadFrom(pluginPath).GetExportedTypes())
                if (typeof(ISAAOnlinePaymentProviderPlugin).IsAssignableFrom(t) && !t.IsAbstract)
                    plugin = (ISAAOnlinePaymentProviderPlugin)Activator.CreateInstance(t);
            if (plugin == null)
                throw new InvalidOperationException("No payment-provider plugin in " + pluginPath);
            return plugin.GetPropertyPageForm().GetPropertyForm(dirty);
        }

        [STAThread]
        public static int Main(string[] args)
        {
            if (args.Length < 2)
            {
                Console.Error.WriteLine("usage: AdminConsoleHost <plugin.dll> <settings.xml> [--close-after SECONDS]");
                return 2;
            }
            bool dirty = false;
            ISAAOnlinePaymentProviderPlugin plugin;
            BasePropertyForm page = OpenPropertyPage(args[0], () => dirty = true, out plugin);
            if (File.Exists(args[1]))
                page.SetParameters(File.ReadAllText(args[1]));
            page.Text = plugin.PluginName + " - " + plugin.PluginDescription;
            if (args.Length > 3 && args[2] == "--close-after")
            {
                var timer = new Timer { Interval = int.Parse(args[3]) * 1000 };
                timer.Tick += (s, e) => page.Close();
                page.Shown += (s, e) => timer.Start();
            }
            Application.Run(page);
            if (dirty)
                File.WriteAllText(args[1], page.GetParameters());
            Console.WriteLine(dirty ? "settings saved to " + args[1] : "settings unchanged");
            return 0;
        }
    }
}
