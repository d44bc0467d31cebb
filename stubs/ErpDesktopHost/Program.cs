// Host program standing in for the ERP desktop (not rebuilt): it signs in the given user, opens the
// given company, hands itself to the BI launcher as the desktop's launcher, and calls LaunchForm for
// a BI menu option, as the desktop does when the option is clicked. Sign-in is not checked.
//   ErpDesktopHost <report> [<parameter>] /company:<name> /number:<n> /server:<server> [/user:<name>]
using System;
using System.Collections.Generic;
using System.Linq;
using Sage.Accounting;
using Sage.Common.UI;

namespace ErpDesktopHost
{
    public class DesktopLauncher : sglaunch.ILauncher2
    {
    }

    public static class Program
    {
        [STAThread]
        public static int Main(string[] args)
        {
            Dictionary<string, string> options = args.Where(a => a.StartsWith("/") && a.Contains(":"))
                .ToDictionary(a => a.Substring(1, a.IndexOf(':') - 1).ToLowerInvariant(), a => a.Substring(a.IndexOf(':') + 1));
            string[] names = args.Where(a => !a.StartsWith("/")).ToArray();
            if (names.Length == 0 || !options.ContainsKey("company") || !options.ContainsKey("number") || !options.ContainsKey("server"))
            {
                Console.Error.WriteLine("usage: ErpDesktopHost <report> [<parameter>] /company:<name> /number:<n> /server:<server> [/user:<name>]");
                return 2;
            }

            Application.ActiveUser = new User { UserName = options.ContainsKey("user") ? options["user"] : Environment.UserName };
            Application.StaticActiveCompany = new Company { Name = options["company"], Number = int.Parse(options["number"]), Server = options["server"] };

            using (CalbeLor.BILauncher.VBLauncher launcher = new CalbeLor.BILauncher.VBLauncher())
            {
                object desktop = new DesktopLauncher();
                launcher.SetLauncher(ref desktop);
                string name = names[0];
                object result;
                if (names.Length > 1)
                {
                    object parameters = new FormArguments(eParameterType.None, names[1]);
                    result = launcher.LaunchForm(ref name, ref parameters);
                }
                else
                {
                    result = launcher.LaunchForm(ref name);
                }
                Console.WriteLine("LaunchForm({0}) returned {1}", name, result ?? "nothing");
            }
            return 0;
        }
    }
}
