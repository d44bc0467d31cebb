// Stand-in for the engine's two servers, which are not in the repo: the central file store
// (IAApplicationLibraryServices, IIAEngineServer) and the remote Excel report server
// (IAWebDeploymentServices, IIAExcelServer). It serves both over .NET remoting tcp on 127.0.0.1.
// Start: IAEngineServerHost <store folder> <cube .xml> [library port, 49500] [deployment port, 49501]
using System;
using System.Collections;
using System.Runtime.Remoting;
using System.Runtime.Remoting.Channels;
using System.Runtime.Remoting.Channels.Tcp;

namespace IAEngineServerHost
{
  public class Program
  {
    public static void Main(string[] args)
    {
      if (args.Length < 2)
      {
        Console.WriteLine("IAEngineServerHost <store folder> <cube .xml> [library port] [deployment port]");
        return;
      }
      int libPort = args.Length > 2 ? int.Parse(args[2]) : 49500;
      int xlPort = args.Length > 3 ? int.Parse(args[3]) : 49501;
      Start(args[0], args[1], libPort, xlPort);
      Console.WriteLine("tcp://127.0.0.1:" + libPort + "/IAApplicationLibraryServices");
      Console.WriteLine("tcp://127.0.0.1:" + xlPort + "/IAWebDeploymentServices");
      Console.WriteLine("Press Enter to stop.");
      // With no console input (started in the background) it serves until it is killed.
      if (Console.ReadLine() == null) System.Threading.Thread.Sleep(System.Threading.Timeout.Infinite);
    }

    /// <summary>
    /// Publishes a file server on the store folder and a report server on the cube, each on its
    /// own tcp channel bound to 127.0.0.1.
    /// </summary>
    public static EngineFileServer Start(string store, string cubeFile, int libPort, int xlPort)
    {
      EngineFileServer files = new EngineFileServer(store, libPort);
      ExcelReportServer excel = new ExcelReportServer(files, cubeFile, xlPort);
      Listen("IAApplicationLibraryServices", libPort);
      Listen("IAWebDeploymentServices", xlPort);
      RemotingServices.Marshal(files, "IAApplicationLibraryServices");
      RemotingServices.Marshal(excel, "IAWebDeploymentServices");
      return files;
    }

    static void Listen(string name, int port)
    {
      IDictionary props = new Hashtable();
      props["name"] = name + port;
      props["port"] = port;
      props["bindTo"] = "127.0.0.1";
      props["machineName"] = "127.0.0.1";
      ChannelServices.RegisterChannel(new TcpChannel(props, null, null), false);
    }
  }
}
