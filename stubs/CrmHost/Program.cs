// Stand-in for the CRM web host: runs plugin pages as the CRM does, by handing a page object to
// FensaTecBase.ExecWebPage, and prints each page's HTML. The plugins sit beside this program.
// Usage: CrmHost <database.sqlite> <function> [<query string>] [<posted form>] [<function> ...]
using System;
using FensaTec.Wrapper;

namespace CrmHost
{
    public static class Program
    {
        public const string PluginFile = "RelatedEntities.dll";

        public static CrmWebPage Run(CrmServer server, string function, string queryString, string formData)
        {
            var page = new CrmWebPage(server, PluginFile, function, queryString, formData);
            new FensaTecBase().ExecWebPage(page, PluginFile, function, "");
            return page;
        }

        public static int Main(string[] args)
        {
            if (args.Length < 2)
            {
                Console.Error.WriteLine("usage: CrmHost <database.sqlite> <function> [<query string>] [<posted form>] [<function> ...]");
                return 2;
            }
            var server = CrmServer.Open(args[0], AppDomain.CurrentDomain.BaseDirectory);
            Environment.CurrentDirectory = AppDomain.CurrentDomain.BaseDirectory;
            for (int i = 1; i < args.Length; i += 3)
                Console.WriteLine(Run(server, args[i], i + 1 < args.Length ? args[i + 1] : "", i + 2 < args.Length ? args[i + 2] : "").Html());
            return 0;
        }
    }
}
