// Part of the web host (run), the stand-in for IIS: Mono's fastcgi server (fastcgi-mono-server4, same arguments)
// that stops as IIS stops an application. Mono's server has no such stop (SIGTERM ends the process with the
// application's domain as it is; --stoppable ends running requests and leaves the domain), so on SIGTERM, which run
// sends once the server has no request left, each application's domain is unloaded through Mono.WebServer
// (HttpRuntime.UnloadAppDomain: its DomainUnload handlers run, its threads are aborted, so their catch and finally
// blocks run), then the server exits. Built by run with mcs.
using System;
using System.Threading;
using Mono.Unix;
using Mono.Unix.Native;
using Mono.WebServer;
using Server = Mono.WebServer.FastCgi.Server;

static class FastCgiServer
{
    static int Main(string[] args)
    {
        var term = new UnixSignal(Signum.SIGTERM);
        int result = Server.Main(args);
        if (result != 0)
            return result;
        term.WaitOne();
        foreach (string arg in args)
            if (arg.StartsWith("--applications="))
                foreach (string app in arg.Substring("--applications=".Length).Split(','))
                {
                    // VPATH:FOLDER, as run gives it
                    VPathToHost path = Server.GetApplicationForPath(null, -1, app.Split(':')[0] + "/", null);
                    IApplicationHost host = path == null ? null : path.AppHost;
                    if (host == null)
                        continue;
                    try
                    {
                        AppDomain domain = host.Domain;
                        host.Unload();
                        while (true)
                        {
                            domain.GetData("");
                            Thread.Sleep(100);
                        }
                    }
                    catch (AppDomainUnloadedException)
                    {
                    }
                }
        Environment.Exit(0);
        return 0;
    }
}
