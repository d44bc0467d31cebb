// Stand-in for the log web service that 019 (DrameVo.IALog) sends its events to. The real server
// can't be had: this .asmx service keeps every event it is sent in a file (web.config LogFile), one
// XML line per event numbered by Ref, and reads them back. Only the members IALog calls are here.
using System;
using System.Configuration;
using System.IO;
using System.Linq;
using System.Web;
using System.Web.Services;
using System.Xml;
using System.Xml.Serialization;
using EltaTix;

namespace EltaTixServer
{
  [WebService(Namespace = "http://bridaTix.com/EltaTixServices/")]
  [WebServiceBinding(Name = "EltaTixServiceSoap", Namespace = "http://bridaTix.com/EltaTixServices/")]
  public class EltaTixService : WebService, IEltaTixService
  {
    static readonly object _lock = new object();
    static readonly XmlSerializer _xs = new XmlSerializer(typeof(LogEvent));

    static string LogFile
    {
      get { return Path.Combine(HttpRuntime.AppDomainAppPath, ConfigurationManager.AppSettings["LogFile"]); }
    }

    string IEltaTixService.Url
    {
      get { return Context.Request.Url.AbsoluteUri; }
      set { throw new NotSupportedException("The service's address is set by its host"); }
    }

    [WebMethod]
    public string WhoAreYou()
    {
      return "EltaTixService on " + Environment.MachineName;
    }

    [WebMethod]
    public void SendToLog(LogEvent _e)
    {
      lock (_lock)
      {
        Directory.CreateDirectory(Path.GetDirectoryName(LogFile));
        _e.Ref = ReadAll().Length + 1;
        StringWriter sw = new StringWriter();
        using (XmlWriter w = XmlWriter.Create(sw, new XmlWriterSettings { OmitXmlDeclaration = true }))
          _xs.Serialize(w, _e);
        // Line breaks in the event's text go in as character references, so the event stays one line.
        File.AppendAllText(LogFile, sw.ToString().Replace("\r", "&#xD;").Replace("\n", "&#xA;") + Environment.NewLine);
      }
    }

    [WebMethod]
    public LogEvent[] LastAsEvents(int n)
    {
      LogEvent[] all = ReadAll();
      return all.Skip(Math.Max(0, all.Length - n)).ToArray();
    }

    [WebMethod]
    public LogEvent GetEntry(int n)
    {
      return ReadAll().FirstOrDefault(e => e.Ref == n);
    }

    static LogEvent[] ReadAll()
    {
      lock (_lock)
      {
        if (!File.Exists(LogFile)) return new LogEvent[0];
        return File.ReadAllLines(LogFile).Where(l => l.Length > 0)
          .Select(l => (LogEvent)_xs.Deserialize(new StringReader(l))).ToArray();
      }
    }
  }
}
