// Stand-in for the remote Excel report server (IIAExcelServer), which runs a workbook's queries in
// Excel on a server machine. Excel can't be had here: a report set on the store is an XML file that
// holds what the workbook would, and its queries run through the engine (015) on the stand-in cube:
//   <ReportSet Catalog="Shop" Cube="Sales">
//     <Query Name="Bikes" Title="Bikes by amount">SELECT ... FROM [Sales]</Query>
//     <Report Path="/Shop/Summary" Ref="Summary!A1">
//       <Parameter Name="Year" Prompt="Which year?" Dimension="Year" Value="[Year].[2024]"/></Report>
//   </ReportSet>
// Query results come back as an HTML table; a report set or a batch writes one .html per query.
using System;
using System.Collections;
using System.IO;
using System.Net;
using System.Text;
using System.Xml;
using IAEngine;
using IAEngine.IAExcelRemote;
using IAEngine.IAMetadata;
using IAEngine.IAUserCommand;
using IAEngine.IAUserSession;
using IAServiceCore;

namespace IAEngineServerHost
{
  public class ExcelReportServer : MarshalByRefObject, IIAExcelServer
  {
    const string NotServed = "Not served by the stand-in report server";
    readonly EngineFileServer _files;
    readonly string _cubeFile;
    readonly int _port;
    string _url;
    readonly Hashtable _logins = new Hashtable();
    readonly ArrayList _play = new ArrayList();
    readonly ArrayList _batches = new ArrayList();
    readonly ArrayList _queue = new ArrayList();

    public ExcelReportServer(EngineFileServer files, string cubeFile, int port)
    {
      _files = files;
      _cubeFile = Path.GetFullPath(cubeFile);
      _port = port;
      _url = "tcp://127.0.0.1:" + port + "/IAWebDeploymentServices";
    }

    public override object InitializeLifetimeService() { return null; }

    public ArrayList StateOfPlay { get { return _play; } }
    public ArrayList StateOfBatch { get { return _batches; } }
    public ArrayList StateOfQueue { get { return _queue; } }
    public string Url { get { return _url; } set { _url = value; } }
    public string WhoAreYou() { return "IAWebDeploymentServices stand-in on " + Dns.GetHostName(); }
    public string WhereAreYou() { return "127.0.0.1"; }
    public int WhatPort() { return _port; }

    public byte[] AcceptAuthenticateRequest(byte[] authenticateRequest, string u, string pw, string yref)
    {
      object ctx;
      byte[] token = IAService.GetServerToken(authenticateRequest, out ctx);
      lock (_logins) _logins[yref] = ctx;
      lock (_play) _play.Add(yref + " " + u);
      return token;
    }

    public byte[] AcceptClientResponse(byte[] clientResponse, string yref)
    {
      object ctx;
      lock (_logins) ctx = _logins[yref];
      return ctx == null ? null : IAService.AcceptClientResponse(ctx, clientResponse);
    }

    public void SessionEnd(string yref)
    {
      lock (_logins) _logins.Remove(yref);
    }

    // The report set named by its claim (bref) or by its path on the store.
    XmlDocument Book(int bref, string aName)
    {
      string central = bref != 0 ? _files.Resolve(bref) : aName;
      if (central == null) central = aName;
      XmlDocument doc = new XmlDocument();
      doc.Load(central.Replace('\\', Path.DirectorySeparatorChar));
      return doc;
    }

    IASession Session(XmlDocument book)
    {
      XmlElement set = book.DocumentElement;
      IASource src = new IASource();
      src.Login("MSOLAP.2", _cubeFile);
      return src.Catalog(set.GetAttribute("Catalog")).Cubes[set.GetAttribute("Cube")].CreateSession();
    }

    static string Html(string title, IACommand c)
    {
      IAResultGrid g = c.Result.ResultGrid;
      object[,] cells = g.GetGrid("");
      string[,] rows = g.GetRowHeaders(false);
      string[,] cols = g.GetColumnHeaders(false);
      StringBuilder s = new StringBuilder("<HTML><body><h3>" + WebUtility.HtmlEncode(title) + "</h3><table border=\"1\">");
      for (int d = 0; d < cols.GetLength(0); d++)
      {
        s.Append("<tr>");
        for (int k = 0; k < rows.GetLength(1); k++) s.Append("<th></th>");
        for (int j = 0; j < cols.GetLength(1); j++) s.Append("<th>" + WebUtility.HtmlEncode(cols[d, j]) + "</th>");
        s.Append("</tr>");
      }
      for (int i = 0; i < cells.GetLength(0); i++)
      {
        s.Append("<tr>");
        for (int k = 0; k < rows.GetLength(1); k++) s.Append("<th>" + WebUtility.HtmlEncode(rows[i, k]) + "</th>");
        for (int j = 0; j < cells.GetLength(1); j++) s.Append("<td>" + WebUtility.HtmlEncode(Convert.ToString(cells[i, j])) + "</td>");
        s.Append("</tr>");
      }
      return s.Append("</table></body></HTML>").ToString();
    }

    // Runs one query of the book; qName null takes the first.
    int Run(int bref, string aName, ref string qName, out string qTitle, out string aResponse)
    {
      qTitle = null;
      try
      {
        XmlDocument book = Book(bref, aName);
        XmlElement q = (XmlElement)(qName == null ? book.SelectSingleNode("/ReportSet/Query") : book.SelectSingleNode("/ReportSet/Query[@Name='" + qName.Replace("'", "") + "']"));
        if (q == null)
        {
          aResponse = "<HTML><body>No query " + WebUtility.HtmlEncode(qName) + " in " + WebUtility.HtmlEncode(aName) + "</body></HTML>";
          return 0;
        }
        qName = q.GetAttribute("Name");
        qTitle = q.GetAttribute("Title");
        IACommand c = new IACommand();
        c.Session = Session(book);
        if (!c.ExecuteMDXString(q.InnerText.Trim()))
        {
          aResponse = "<HTML><body>The query " + WebUtility.HtmlEncode(qName) + " fails on the cube</body></HTML>";
          return 0;
        }
        aResponse = Html(qTitle, c);
        return 1;
      }
      catch (Exception e)
      {
        aResponse = "<HTML><body>" + WebUtility.HtmlEncode(e.Message) + "</body></HTML>";
        return 0;
      }
    }

    public int RunQuery(string yref, string u, string pw, int bref, string aName, ref string qName,
      string[] href, string[] slicechanges, string drillon, ref int[] paging,
      out string qTitle, out string[] slice, out string aResponse)
    {
      slice = new string[0];
      return Run(bref, aName, ref qName, out qTitle, out aResponse);
    }

    public int RunQueryFullHTML(string yref, string u, string pw, int bref, string aName, int onSheet, ref string qName,
      string[] href, string[] slicechanges, string drillon, ref int[] paging,
      out string qTitle, out string[] slice, out string[] filelist, out string[] filecontent, out string[] chartlist, out string[] sheetlist, out string[] rslist, out string[] rsrefs, out string aResponse)
    {
      return RunQueryHTML(yref, bref, aName, null, ref qName, href, slicechanges, drillon, ref paging, out qTitle, out slice,
        out filelist, out filecontent, out chartlist, out sheetlist, out rslist, out rsrefs, out aResponse);
    }

    public int RunQueryHTML(string yref, int bref, string aName, string sName, ref string qName,
      string[] href, string[] slicechanges, string drillon, ref int[] paging,
      out string qTitle, out string[] slice, out string[] filelist, out string[] filecontent, out string[] chartlist, out string[] sheetlist, out string[] rslist, out string[] rsrefs, out string aResponse)
    {
      slice = chartlist = sheetlist = new string[0];
      int ok = Run(bref, aName, ref qName, out qTitle, out aResponse);
      filelist = ok == 0 ? new string[0] : new string[] { qName + ".html" };
      filecontent = ok == 0 ? new string[0] : new string[] { aResponse };
      if (GetRSReports(yref, bref, aName, out rslist, out rsrefs) == 0) rslist = rsrefs = new string[0];
      return ok;
    }

    public int RunQueryChart(string yref, int bref, string aName, string chartname, out string aResponse)
    {
      aResponse = NotServed;
      return 0;
    }

    public int PublishQuery(string yref, int bref, string aName, ref string qName,
      string[] href, string[] slicechanges, string drillon, ref int[] paging,
      out string qTitle, out string[] slice, out string aResponse)
    {
      qTitle = null; slice = null; aResponse = NotServed;
      return 0;
    }

    public int GetMembers(string yref, int bref, string aName, string qName, string dName, string mName, bool expand,
      string[] slicechanges, out string[] aMembers, out string[] slice)
    {
      aMembers = slice = null;
      return 0;
    }

    public int ChangeRSReport(string yref, int bref, string aName, string rsPath, string rsParams, string rsRef) { return 0; }

    XmlNodeList Reports(int bref, string aName) { return Book(bref, aName).SelectNodes("/ReportSet/Report"); }

    XmlElement Report(int bref, string aName, string rsPath, string rsRef)
    {
      foreach (XmlElement r in Reports(bref, aName))
        if (r.GetAttribute("Path") == rsPath && (rsRef == null || r.GetAttribute("Ref") == rsRef)) return r;
      return null;
    }

    /// <summary>The Reporting Services reports the book shows, with the cells they sit at.</summary>
    public int GetRSReports(string yref, int bref, string aName, out string[] rsPaths, out string[] rsRefs)
    {
      rsPaths = rsRefs = null;
      try
      {
        XmlNodeList l = Reports(bref, aName);
        rsPaths = new string[l.Count];
        rsRefs = new string[l.Count];
        for (int i = 0; i < l.Count; i++)
        {
          rsPaths[i] = ((XmlElement)l[i]).GetAttribute("Path");
          rsRefs[i] = ((XmlElement)l[i]).GetAttribute("Ref");
        }
        return l.Count;
      }
      catch { return 0; }
    }

    public int GetRSParams(string yref, int bref, string aName, string rsPath, string rsRef, out string[] rsParams)
    {
      rsParams = null;
      try
      {
        XmlElement r = Report(bref, aName, rsPath, rsRef);
        if (r == null) return 0;
        XmlNodeList l = r.SelectNodes("Parameter");
        rsParams = new string[l.Count];
        for (int i = 0; i < l.Count; i++) rsParams[i] = ((XmlElement)l[i]).GetAttribute("Name");
        return l.Count;
      }
      catch { return 0; }
    }

    /// <summary>
    /// A parameter's values are the members under the All member of its dimension, read from the
    /// cube; sel_idx points at its current value.
    /// </summary>
    public int GetRSValues(string yref, int bref, string aName, string rsPath, string rsRef, string rsParam, out int sel_idx, out string rsPrompt, out string[] rsCaptions, out string[] rsValues)
    {
      sel_idx = -1; rsPrompt = null; rsCaptions = rsValues = null;
      try
      {
        XmlDocument book = Book(bref, aName);
        XmlElement r = Report(bref, aName, rsPath, rsRef);
        XmlElement p = r == null ? null : (XmlElement)r.SelectSingleNode("Parameter[@Name='" + rsParam.Replace("'", "") + "']");
        if (p == null) return 0;
        rsPrompt = p.GetAttribute("Prompt");
        IAMemberSet members = Session(book).Dimensions[p.GetAttribute("Dimension")].DefaultHierarchy.DefaultMember.GetChildren();
        ArrayList captions = new ArrayList(), values = new ArrayList();
        foreach (IAMember m in members)
        {
          if (m.UniqueName == p.GetAttribute("Value")) sel_idx = values.Count;
          captions.Add(m.Name);
          values.Add(m.UniqueName);
        }
        rsCaptions = (string[])captions.ToArray(typeof(string));
        rsValues = (string[])values.ToArray(typeof(string));
        return rsValues.Length;
      }
      catch { return 0; }
    }

    public int CollectQueryDetails(string yref, int bref, string aName, string qName, ref int[] paging, out string qTitle, out string[] slice)
    {
      qTitle = null; slice = null;
      return 0;
    }

    public int NavigateDim(string yref, int bref, string aName, string qName, string dName, string action, out string aMember)
    {
      aMember = null;
      return 0;
    }

    public int FindMember(string yref, int bref, string aName, string qName, string dName, string mName, out string[] m)
    {
      m = null;
      return 0;
    }

    /// <summary>
    /// Runs every query of the report set and writes each as &lt;query&gt;.html into target_subdir
    /// beside the report set.
    /// </summary>
    public bool RunReportSet(string yref, int bref, string aName, string target_subdir, out string err)
    {
      err = null;
      try
      {
        string central = aName ?? _files.Resolve(bref);
        XmlDocument book = Book(0, central);
        string dir = Path.Combine(Path.GetDirectoryName(central.Replace('\\', Path.DirectorySeparatorChar)), target_subdir ?? "");
        Directory.CreateDirectory(dir);
        foreach (XmlElement q in book.SelectNodes("/ReportSet/Query"))
        {
          string qName = q.GetAttribute("Name"), qTitle, html;
          if (Run(0, central, ref qName, out qTitle, out html) == 0)
          {
            err = "The query " + qName + " of " + central + " fails";
            return false;
          }
          File.WriteAllText(Path.Combine(dir, qName + ".html"), html);
        }
        return true;
      }
      catch (Exception e)
      {
        err = e.Message;
        return false;
      }
    }

    public int GetReadyHint(string yref, int bref, string aName, int onSheet) { return 0; }

    /// <summary>The folder a batch wrote its reports to.</summary>
    public string ReportFile(int bref)
    {
      string[] b = BatchStatus(bref);
      return b == null ? null : b[2];
    }

    /// <summary>
    /// s names a report set on the store; it runs into the folder Batch&lt;n&gt; beside it. Gives
    /// the batch number and its state.
    /// </summary>
    public string[] SubmitBatch(string yref, string s, string aUrl, string fUrl)
    {
      int bref;
      lock (_batches) bref = _batches.Count + 1;
      string target = "Batch" + bref, err;
      string[] state = new string[] { bref.ToString(), "Running", null };
      lock (_batches) _batches.Add(state);
      bool ok = RunReportSet(yref, 0, s, target, out err);
      string folder = s.Substring(0, s.LastIndexOf('\\') + 1) + target;
      state[1] = ok ? "Done" : "Failed: " + err;
      state[2] = ok ? folder : null;
      return new string[] { state[0], state[1] };
    }

    public string[] BatchStatus(int bref)
    {
      lock (_batches)
        return bref > 0 && bref <= _batches.Count ? (string[])((string[])_batches[bref - 1]).Clone() : null;
    }
  }
}
