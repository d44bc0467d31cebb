// Stand-in for the central file store server (IIAEngineServer): a folder on this machine is the
// store. Paths go over the wire in the server's own form, backslash-separated, as the clients
// (015 IACentralFiles, 027 frmStore) split them; BaseRoot is the store folder.
using System;
using System.Collections;
using System.IO;
using System.Net;
using IAEngineServer;
using IAServiceCore;

namespace IAEngineServerHost
{
  public class EngineFileServer : MarshalByRefObject, IIAEngineServer
  {
    class Claim { public string Path; public string Session; }
    class Transfer { public string Path; public FileStream Stream; public bool Upload; public long Count; }

    readonly string _base;
    string _root;
    string _url;
    readonly int _port;
    int _updates;
    int _nextRef;
    readonly Hashtable _logins = new Hashtable();
    readonly Hashtable _claims = new Hashtable();
    readonly Hashtable _transfers = new Hashtable();

    public EngineFileServer(string store, int port)
    {
      System.IO.Directory.CreateDirectory(store);
      _base = Central(Path.GetFullPath(store)).TrimEnd('\\') + "\\";
      _root = _base;
      _port = port;
      _url = "tcp://127.0.0.1:" + port + "/IAApplicationLibraryServices";
    }

    public override object InitializeLifetimeService() { return null; }

    static string Central(string local) { return local.Replace(Path.DirectorySeparatorChar, '\\'); }
    static string Local(string central) { return central.Replace('\\', Path.DirectorySeparatorChar); }

    int NextRef() { lock (this) return ++_nextRef; }
    void Changed() { lock (this) _updates++; }

    // The challenge-response login of 025/024: the server side of the token exchange.
    public byte[] AcceptAuthenticateRequest(byte[] authenticateRequest, string u, string pw, out int yref)
    {
      object ctx;
      byte[] token = IAService.GetServerToken(authenticateRequest, out ctx);
      yref = NextRef();
      lock (_logins) _logins[yref] = ctx;
      return token;
    }

    public byte[] AcceptClientResponse(byte[] clientResponse, int yref)
    {
      object ctx;
      lock (_logins) ctx = _logins[yref];
      if (ctx == null) return null;
      return IAService.AcceptClientResponse(ctx, clientResponse);
    }

    public string Url { get { return _url; } set { _url = value; } }
    public string WhoAreYou() { return "IAApplicationLibraryServices stand-in on " + Dns.GetHostName(); }
    // Where the clients reach it: the address it listens on.
    public string WhereAreYou() { return "127.0.0.1"; }
    public int WhatPort() { return _port; }
    public int UpdateCount { get { return _updates; } }
    public int GetUpdateCount() { return _updates; }
    public string Root() { return _root; }
    public string Root(string s)
    {
      if (s != null) _root = s;
      return _root;
    }
    public string BaseRoot() { return _base; }

    /// <summary>
    /// Folders come first, their names marked with a leading '+', then the files; b holds the
    /// full paths.
    /// </summary>
    public int Directory(int yref, string at, string aPattern, out string[] a, out string[] b)
    {
      a = b = null;
      string dir = Local(at);
      if (!System.IO.Directory.Exists(dir)) return 0;
      ArrayList names = new ArrayList(), paths = new ArrayList();
      foreach (string d in System.IO.Directory.GetDirectories(dir, aPattern))
      {
        names.Add("+" + Path.GetFileName(d));
        paths.Add(Central(d));
      }
      foreach (string f in System.IO.Directory.GetFiles(dir, aPattern))
      {
        names.Add(Path.GetFileName(f));
        paths.Add(Central(f));
      }
      a = (string[])names.ToArray(typeof(string));
      b = (string[])paths.ToArray(typeof(string));
      return a.Length;
    }

    public int FindFiles(int yref, string aPattern, out string[] aListOf)
    {
      string[] found = System.IO.Directory.GetFiles(Local(_root), aPattern, SearchOption.AllDirectories);
      aListOf = new string[found.Length];
      for (int i = 0; i < found.Length; i++) aListOf[i] = Central(found[i]);
      return found.Length;
    }

    /// <summary>
    /// A file held under one session can't be claimed under another; 0 refuses.
    /// </summary>
    public int ClaimAndHold(int yref, string aFilePath, string aSessionId)
    {
      if (!File.Exists(Local(aFilePath))) return 0;
      lock (_claims)
      {
        foreach (Claim c in _claims.Values)
          if (c.Path == aFilePath && c.Session != null && c.Session != aSessionId) return 0;
        int r = NextRef();
        _claims[r] = new Claim { Path = aFilePath, Session = aSessionId };
        return r;
      }
    }

    public string Resolve(int aRef)
    {
      lock (_claims) { Claim c = (Claim)_claims[aRef]; return c == null ? null : c.Path; }
    }

    public void Release(int aRef) { lock (_claims) _claims.Remove(aRef); }

    public void SessionEnd(string aSessionId)
    {
      lock (_claims)
      {
        ArrayList done = new ArrayList();
        foreach (DictionaryEntry e in _claims)
          if (((Claim)e.Value).Session == aSessionId) done.Add(e.Key);
        foreach (object k in done) _claims.Remove(k);
      }
    }

    // Upload: the client reads a store file in chunks.
    public int BeginUpload(int yref, string aFilePath)
    {
      try
      {
        Transfer t = new Transfer { Path = aFilePath, Upload = true, Stream = File.OpenRead(Local(aFilePath)) };
        int r = NextRef();
        lock (_transfers) _transfers[r] = t;
        return r;
      }
      catch { return 0; }
    }

    public int UploadRead(int aRef, int length, out byte[] b)
    {
      Transfer t;
      lock (_transfers) t = (Transfer)_transfers[aRef];
      b = new byte[length];
      int n = t.Stream.Read(b, 0, length);
      t.Count += n;
      return n;
    }

    public bool EndUpload(int aRef, long totalLength)
    {
      Transfer t;
      lock (_transfers) { t = (Transfer)_transfers[aRef]; _transfers.Remove(aRef); }
      if (t == null) return false;
      t.Stream.Close();
      return t.Count == totalLength;
    }

    // Download: the client writes a store file in chunks; it takes its place at EndDownload when
    // the byte count agrees.
    public int BeginDownload(int yref, string aFilePath)
    {
      try
      {
        string target = Local(aFilePath);
        if (!System.IO.Directory.Exists(Path.GetDirectoryName(target))) return 0;
        Transfer t = new Transfer { Path = target, Stream = File.Create(target + ".part") };
        int r = NextRef();
        lock (_transfers) _transfers[r] = t;
        return r;
      }
      catch { return 0; }
    }

    public bool DownloadWrite(int aRef, byte[] b, int length)
    {
      Transfer t;
      lock (_transfers) t = (Transfer)_transfers[aRef];
      if (t == null) return false;
      t.Stream.Write(b, 0, length);
      t.Count += length;
      return true;
    }

    public bool EndDownload(int aRef, long totalLength)
    {
      Transfer t;
      lock (_transfers) { t = (Transfer)_transfers[aRef]; _transfers.Remove(aRef); }
      if (t == null) return false;
      t.Stream.Close();
      if (t.Count != totalLength)
      {
        File.Delete(t.Path + ".part");
        return false;
      }
      if (File.Exists(t.Path)) File.Delete(t.Path);
      File.Move(t.Path + ".part", t.Path);
      Changed();
      return true;
    }

    bool Do(Action a)
    {
      try { a(); Changed(); return true; }
      catch { return false; }
    }

    public bool Delete(int yref, string onCentral)
    {
      string f = Local(onCentral);
      return File.Exists(f) && Do(() => File.Delete(f));
    }
    public bool DeleteDirectory(int yref, string onCentral) { return Do(() => System.IO.Directory.Delete(Local(onCentral), true)); }
    public bool CreateDirectory(int yref, string onCentral) { return Do(() => System.IO.Directory.CreateDirectory(Local(onCentral))); }
    public bool Rename(int yref, string onCentral, string toCentral) { return Do(() => System.IO.Directory.Move(Local(onCentral), Local(toCentral))); }
    public bool CopyFile(int yref, string onCentral, string toCentral) { return Do(() => File.Copy(Local(onCentral), Local(toCentral), true)); }
    public bool CopyDirectory(int yref, string onCentral, string toCentral) { return Do(() => Copy(Local(onCentral), Local(toCentral))); }

    static void Copy(string from, string to)
    {
      System.IO.Directory.CreateDirectory(to);
      foreach (string f in System.IO.Directory.GetFiles(from)) File.Copy(f, Path.Combine(to, Path.GetFileName(f)), true);
      foreach (string d in System.IO.Directory.GetDirectories(from)) Copy(d, Path.Combine(to, Path.GetFileName(d)));
    }

    public string[] GetFileAttributes(int yref, string onCentral)
    {
      string f = Local(onCentral);
      if (!File.Exists(f) && !System.IO.Directory.Exists(f)) return null;
      return new string[] { File.GetCreationTime(f).ToString(), File.GetLastAccessTime(f).ToString(), File.GetLastWriteTime(f).ToString() };
    }

    public bool DirectoryExists(int yref, string onCentral) { return System.IO.Directory.Exists(Local(onCentral)); }
    public bool FileExists(int yref, string onCentral) { return File.Exists(Local(onCentral)); }

    public ArrayList StateOfFiles
    {
      get
      {
        ArrayList l = new ArrayList();
        lock (_claims)
          foreach (DictionaryEntry e in _claims)
            l.Add(e.Key + " " + ((Claim)e.Value).Path + " " + ((Claim)e.Value).Session);
        return l;
      }
    }
  }
}
