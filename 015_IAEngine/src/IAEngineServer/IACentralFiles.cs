using System;
using System.IO;
using System.Net;

namespace IAEngineServer
{
  /// <summary>
  /// Summary description for IACentralFiles.
  /// </summary>
  public class IACentralFiles
  {
    // Location
    static IIAEngineServer _srv = null;
    static bool _co_loc = false;
    static string _TempBase = Path.Combine(Path.GetPathRoot(Path.GetTempPath()), Path.Combine("IAStore", "Temp"));
    static bool _allow_co_loc = true;

    // Force the connection type used to reach the engine server.
    public static void MustUseHttp()            { IAEngineClient.MustUseHttp();   }
    public static void MustUseTcp()             { IAEngineClient.MustUseTcp();    }

    // In case state is stuffed.
    public static void ResetConnection()        { IAEngineClient.ResetConnection();}

    /// <summary>
    /// The server handle is fetched lazily and cached in a static field. A failed lookup leaves it
    /// null, so the next call tries again, and every public method checks for null before using it.
    /// </summary>
    static void _connect()
    {
      if (_srv==null)
      {
        _srv = IAEngineClient.ToBestEngineServer;
        if (_srv!=null)
        {
          // Co-location is worked out only once, on the first successful connect. _co_loc keeps
          // that value until AreWeTogether is called again.
          AreWeTogether(System.Net.Dns.GetHostName());
        }
      }
    }

    /// <summary>
    /// Who the heck are we talking to? probably a development server,
    /// or maybe a production server at a remote location.
    /// </summary>
    public static string WhoAreYou()
    {
      _connect();
      if (_srv!=null)
      {
        return _srv.WhoAreYou();
      }
      return null;
    }
    /// <summary>
    /// What is the physical name that this server is running on?
    /// </summary>
    public static string WhereAreYou()
    {
      _connect();
      if (_srv!=null)
      {
        return _srv.WhereAreYou();
      }
      return null;
    }

    /// <summary>
    /// Does this computer have direct access to the services of the central store.
    /// As in the App server is the same as the Engine server.
    /// True means that we can just use the file system functions instead of going 
    /// through the on-demand communications channel.
    /// We shouldn't need to run this one before using any of stuff - it will be taken care of
    /// auto-magically for you each time you use something from it.
    /// </summary>
    public static bool AreWeTogether(string Here)
    {
      _connect();
      if (_srv!=null) 
      {
        // Co-location is decided by comparing the server's machine name with this host name, both
        // as plain strings. When it holds, every operation below takes the File/Directory branch
        // instead of the server calls.
        _co_loc = (_srv.WhereAreYou()==Here);
        // _allow_co_loc can veto the local path even when the names match, forcing every call
        // through the server.
        _co_loc = _allow_co_loc && _co_loc;
      }
      else
      {
        _co_loc = false;
      }
      return _co_loc;
    }

    /// <summary>
    /// This is useful when the central end is a server machine using actual
    /// legitimate IP forwarding.
    /// </summary>
    public static int WhatPort()
    {
      _connect();
      if (_srv==null)
      {
        // 0 means no server could be reached.
        return 0;
      }
      return _srv.WhatPort();
    }

    /// <summary>
    /// SessionEnd - now there's a requirement!
    /// This tells us that we're done with our edits and we might as well iinform
    /// the rest of the world that we have released all our claims and locks on cetrain
    /// partivular files.
    /// </summary>
    public static void SessionEnd(string aSessionId)
    {
      IAEngineClient.SessionEnd(aSessionId);
    }

    /// <summary>
    /// Call this once with urgency so that we know what number we're
    /// pointing at.
    /// </summary>
    public static int GetUpdateCount()
    {
      _connect();
      if (_srv==null)
      {
        // -1 means no server could be reached; it is distinct from any count the server returns.
        return -1;
      }
      return _srv.GetUpdateCount();
    }

    /// <summary>
    /// Get and Set the root directory which we are describing for
    /// the entire system.
    /// </summary>
    public static string Root() // GET me the root 
    {
      _connect();
      if (_srv!=null)
      {
        return _srv.Root();
      }
      return null;
    }
    /// <summary>
    /// Root(newRoot) - SET the root to reflect a new base.
    /// </summary>
    public static string Root(string newRoot) // SET the root
    {
      _connect();
      if (_srv!=null)
      {
        return _srv.Root(newRoot);
      }
      return null;
    }
    /// <summary>
    /// If there is a standard place to put the root, we will possibly need to be
    /// able to get at the root that we need to make it from, for example
    /// in InfoAdvizer on a corporate network we might put the standard root at
    /// F:\ia_app. But the directory that we would be using would be F:\
    /// Since F:\ia_app is the standard root here, we need to be able to find F:\
    /// using this function. 
    /// </summary>
    public static string BaseRoot() // GET me the root 
    {
      _connect();
      if (_srv!=null)
      {
        return _srv.BaseRoot();
      }
      return null;
    }

    /// <summary>
    /// A Standard Convenience function, won't actually use IAEngineServer so is.
    /// public static, a good check for write permission problems before you start
    /// using other stuff.
    /// </summary>
    public static bool CanWriteToDirectory(string aDirPath)
    {
      // A GUID file name keeps the probe from colliding with or overwriting an existing file. The
      // finally block removes it even when the write failed, and ignores errors from that delete.
      string aTempPath = Path.Combine(aDirPath, Guid.NewGuid().ToString());
      try
      {
        StreamWriter w = File.CreateText(aTempPath);
        w.Close();
      }
      catch
      {
        return false;
      }
      finally
      {
        try
        {
          File.Delete(aTempPath);
        }
        catch
        { }
      }
      return true;
    }
    public static bool CanReadFile(string aFilePath)
    {
      try
      {
        StreamReader s = File.OpenText(aFilePath);
        s.Close();
      }
      catch
      {
        return false;
      }
      return true;
    }

    /// <summary>
    /// Following standard C Runtime conventions, FindFiles accepts a pattern and then
    /// searches in the working directory for the files that match that pattern.
    /// The result it returns is an array of strings ... you can count them all ... or
    /// you can probably create your own string array for bigger values of N. Dare to dream!
    /// </summary>
    public static int FindFiles(string u, string pw,  string aPattern, out string[] aListOf)
    {
      aListOf = null;
      _connect();
      if (_srv==null)
      {
        return 0;
      }
      int userRef = IAEngineClient.authenticate(_srv, u, pw);
      return _srv.FindFiles(userRef, aPattern, out aListOf);
    }
    public static int FindFiles(string aPattern, out string[] aListOf)
    {
      return FindFiles(null, null, aPattern, out aListOf);
    }

    /// <summary>
    /// Simply a repurposed form of a directory function - we number the directories we find
    /// and pass them back in a pair, 0 or almost always more directories that match the name.
    /// </summary>
    public static string[,] Directory(string u, string pw,  string at, string aPattern)
    {
      _connect();
      if (_srv==null)
      {
        return null;
      }
      string[] names;
      string[] paths;
      int userRef = IAEngineClient.authenticate(_srv, u, pw);
      // The count from the server sets the array size. names and paths are expected to hold at
      // least cnt entries, with the same index pairing a name and its path.
      int cnt = _srv.Directory(userRef, at, aPattern, out names, out paths);
      if (cnt > 0 && names!=null && paths!=null)
      {
        // Column 0 holds the entry name and column 1 its path. Null is returned for zero entries
        // as well as for no server.
        string[,] newPaths = new string[cnt, 2];
        for (int i = 0; i < cnt; i++)
        {
          newPaths[i, 0] = names[i];
          newPaths[i, 1] = paths[i];
        }
        return newPaths;
      }
      return null;
    }
    public static string[,] Directory(string at, string aPattern)
    {
      return Directory(null, null, at, aPattern);
    }
    public static int Directory(string u, string pw, string at, string aPattern, out string[] a, out string[] b)
    {
      _connect();
      a = b = null;
      if (_srv==null)
      {
        return 0;
      }
      int userRef = IAEngineClient.authenticate(_srv, u, pw);
      return _srv.Directory(userRef, at, aPattern, out a, out b);
    }
    public static int Directory(string at, string aPattern, out string[] a, out string[] b)
    {
      return Directory(null, null, at, aPattern, out a, out b);
    }


    /// <summary>
    /// Pass in the whatever name you want to a file on the Central store, and we will go about
    /// making sure that nobody else gets their grubby little mimes fingers on it. You will get
    /// a reference number pack, use this anytime you wnat us to resolve the reference into a true
    /// name, or anything where you need to identify the file.
    /// </summary>
    public static int Claim(string aFilePath)
    {
      _connect();
      if (_srv!=null)
      {
        // User reference 0 and a null session are sent for the credential-less claim. A return of
        // 0 is also what comes back when no server is reachable.
        return _srv.ClaimAndHold(0, aFilePath, null);
      }
      return 0;
    }
    public static int Claim(string u, string pw, string aFilePath)
    {
      _connect();
      // Authentication runs before the null check, so IAEngineClient.authenticate may be handed a
      // null server.
      int userRef = IAEngineClient.authenticate(_srv, u, pw);
      if (_srv!=null)
      {
        return _srv.ClaimAndHold(userRef, aFilePath, null);
      }
      return 0;
    }
    public static int Claim(string u, string pw, string aFilePath, string aSessionId)
    {
      _connect();
      int userRef = IAEngineClient.authenticate(_srv, u, pw);
      if (_srv!=null)
      {
        return _srv.ClaimAndHold(userRef, aFilePath, aSessionId);
      }
      return 0;
    }
    /// <summary>
    /// Pass in a reference pack of a file, and we will string back the actual file name in 
    /// the Central store.
    /// </summary>
    public static string Resolve(int aRef)
    {
      _connect();
      if (_srv!=null)
      {
        return _srv.Resolve(aRef);
      }
      return null;
    }
    /// <summary>
    /// Request a central store file to be released and done away with.
    /// Pass in a reference pack of a file and the central files server will release it
    /// and free it for other important people who need to edit the file.
    /// </summary>
    public static void Release(int aRef)
    {
      _connect();
      if (_srv!=null)
      {
        _srv.Release(aRef);
      }
    }

    /// <summary>
    /// Begin an upload of a file from the central store, return to me
    /// a reference pack to this upload. Then we will use the reference pack
    /// to receive chunks of the file.
    /// When done, send back the Reference Pack and an EndUpload request to the
    /// server to indicate to that side that we don't have anymore interest in 
    /// this file.
    /// </summary>
    public static int BeginUpload(string fromCentral)
    {
      return BeginUpload(null, null, fromCentral);
    }
    public static int BeginUpload(string u, string pw, string fromCentral)
    {
      _connect();
      int userRef = IAEngineClient.authenticate(_srv, u, pw);
      if (_srv==null)
      {
        return 0;
      }
      return _srv.BeginUpload(userRef, fromCentral);
    }
    /// <summary>
    /// Get chunks of the file requested in Begin Upload
    /// </summary>
    /// <param name="aRef">Reference Pack of the file being read from the Central Server as received from BeginUpload</param>
    /// <param name="aLength">The size of the batch to retrieve</param>
    /// <param name="b">Returned Bytes</param>
    /// <returns>The actual number of bytes received by this read - zero on EOF</returns>
    public static int UploadRead(int aRef, int aLength, out byte[] b)
    {
      _connect();
      b = null;
      if (_srv==null)
      {
        return 0;
      }
      return _srv.UploadRead(aRef, aLength, out b);
    }
    public static bool EndUpload(int aRef, long aLength)
    {
      _connect();
      if (_srv==null)
      {
        return false;
      }
      return _srv.EndUpload(aRef, aLength);
    }
    /// <summary>
    /// Simple-to-use function that copies a file from the central store to a local path.
    /// </summary>
    public static bool GetFromServer(string u, string pw, string fromCentral, string toLocal)
    {
      FileStream s = null;
      try
      {
        if (!System.IO.Directory.Exists(Path.GetDirectoryName(toLocal)))
        {
          System.IO.Directory.CreateDirectory(Path.GetDirectoryName(toLocal));
        }
      }
      catch
      {
        return false;
      }
      try
      {
        s = new FileStream(toLocal, FileMode.Create, FileAccess.Write);
      }
      catch
      {
        return false;
      }
      _connect();
      if (_srv==null)
      {
        s.Close();
        return false;
      }

      byte[] bytes = null;
      long inWrote = 0;
      int bytesRead;
      int userRef = IAEngineClient.authenticate(_srv, u, pw);
      int refPack;
      // A reference pack of 0 means the server refused the upload. The empty file just created by
      // FileMode.Create is deleted so no zero-length file is left behind.
      if ((refPack = _srv.BeginUpload(userRef, fromCentral))==0)
      {
        s.Close();
        try { File.Delete(toLocal); } catch { }
        return false;
      }
      try
      {
        // Pulls chunks of up to 8196 bytes until the server returns 0, which marks end of file.
        // The running total inWrote is passed to EndUpload so the server can check it against what
        // it sent.
        while((bytesRead = _srv.UploadRead(refPack, 8196, out bytes)) != 0)
        {
          inWrote += bytesRead;
          s.Write(bytes, 0, bytesRead);
        }
      }
      catch
      {
        // On a failed read the upload is still ended with the count so far, so the server can drop
        // its reference pack. The partial local file is then removed; both cleanups swallow their
        // own errors.
        s.Flush();
        s.Close();
        try { _srv.EndUpload(refPack, inWrote); } catch { }
        try { File.Delete(toLocal); } catch { }
        return false;
      }
      bytes=null;
      s.Flush();
      s.Close();
      // The local file is already closed here. If the server rejects the final length, the partial
      // copy is deleted so callers never see a truncated file reported as a failure.
      if (_srv.EndUpload(refPack, inWrote))
      {
        return true;
      }
      try { File.Delete(toLocal); } catch { }
      return false;
    }
    public static bool CopyFromServer(string fromCentral, string toLocal)
    {
      return CopyFromServer(null, null, fromCentral, toLocal);
    }
    public static bool CopyFromServer(string u, string pw, string fromCentral, string toLocal)
    {
      // _co_loc is false until something has connected. Calling this before any other server call
      // takes the remote path even on the engine machine.
      if (_co_loc)
      {
        try
        {
          File.Copy(fromCentral, toLocal, true);
          return true;
        }
        catch
        {
          return false;
        }
      }
      return GetFromServer(u, pw, fromCentral, toLocal);
    }

    // If it is the local host, we are able to simply return the path of the file that
    // we are needing. Otherwise we will need to transfer the file, return an unused temp
    // path, and return the new location.  The user is expected to use the temp path and
    // delete the path afterwards.
    public static string NeedCopy(string fromCentral)
    {
      // On the engine machine no copy is made, and the central path itself comes back. Null is
      // returned when a copy fails.
      if (_co_loc)
      {
        return fromCentral;
      }

      // The temp name is a fresh GUID under TempBase, for example c:\IAStore\Temp\<guid>.
      // GetFromServer creates the folder if it is missing. The caller owns the file and must
      // delete it.
      string toLocal = Path.Combine(_TempBase, Guid.NewGuid().ToString());
      if (CopyFromServer(null, null, fromCentral, toLocal))
      {
        return toLocal;
      }
      try 
      { 
        File.Delete(toLocal);
      }
      catch 
      { 
      }
      return null;
    }

    public static int BeginDownload(string u, string pw, string toCentral)
    {
      _connect();
      int userRef = IAEngineClient.authenticate(_srv, u, pw);
      if (_srv==null)
      {
        return 0;
      }
      return _srv.BeginDownload(userRef, toCentral);
    }
    public static bool DownloadWrite(int aRef, byte[] b, int aLength)
    {
      _connect();
      if (_srv==null)
      {
        return false;
      }
      return _srv.DownloadWrite(aRef, b, aLength);
    }
    public static bool EndDownload(int aRef, long aLength)
    {
      _connect();
      if (_srv==null)
      {
        return false;
      }
      return _srv.EndDownload(aRef, aLength);
    }
    public static bool SendToServer(string fromLocal, string toCentral)
    {
      return SendToServer(null, null, fromLocal, toCentral);
    }
    public static bool SendToServer(string u, string pw, string fromLocal, string toCentral)
    {
      FileStream s = null;
      try
      {
        s = new FileStream(fromLocal, FileMode.Open, FileAccess.Read);
      }
      catch
      {
        return false;
      }
      _connect();
      if (_srv==null)
      {
        s.Close();
        return false;
      }
      byte[] bytes = new byte[8192];
      long outRead = 0;
      int bytesRead;
      int userRef = IAEngineClient.authenticate(_srv, u, pw);
      int refPack;
      if ((refPack = _srv.BeginDownload(userRef, toCentral))==0)
      {
        s.Close();
        return false;
      }
      // Each DownloadWrite sends only the first bytesRead bytes of the shared 8192-byte buffer. If
      // the server refuses a chunk, the loop stops early but still calls EndDownload with the
      // bytes counted so far, including the refused chunk.
      while((bytesRead = s.Read(bytes, 0, 8192)) != 0)
      {
        outRead += bytesRead;
        if (!_srv.DownloadWrite(refPack, bytes, bytesRead))
        {
          break;
        }
      }
      s.Close();
      // The result depends only on EndDownload; a refused chunk is reported only through what the
      // server decides about outRead.
      return _srv.EndDownload(refPack, outRead);
    }
    public static bool CopyToServer(string fromLocal, string toCentral)
    {
      return CopyToServer(null, null, fromLocal, toCentral);
    }
    public static bool CopyToServer(string u, string pw, string fromLocal, string toCentral)
    {
      if (_co_loc)
      {
        try
        {
          File.Copy(fromLocal, toCentral, true);
          return true;
        }
        catch
        {
          return false;
        }
      }
      return SendToServer(u, pw, fromLocal, toCentral);
    }

    /// <summary>
    /// Same as a connectionless copy from server, Great for parsing what's on offer,
    /// this does the horrific job of getting File Directories and sending them all back.
    /// </summary>
    public static bool CopyDirectoryToServer(string fromLocal, string toCentral)
    {
      return CopyDirectoryToServer(null, null, fromLocal, toCentral);
    }
    public static bool CopyDirectoryToServer(string u, string pw, string fromLocal, string toCentral)
    {
      if (_co_loc)
      {
        // With co-location the local recursive copy is used and the credentials play no part.
        return CopyDirectory(fromLocal, toCentral);
      }

      string[] files;
      try
      {
        files = System.IO.Directory.GetFiles(fromLocal);
        // The remote folder is created before any file is sent into it. Its return value is not
        // checked.
        CreateDirectory(u, pw, toCentral);
        foreach (string asFile in files)
        {
          // Each file is sent with the same u and pw used for the folder and the recursion.
          // A file that fails to copy ends the method with false.
          if (!CopyToServer(u, pw, asFile, Path.Combine(toCentral, Path.GetFileName(asFile))))
          {
            return false;
          }
        }
        string[] dirs;
        dirs = System.IO.Directory.GetDirectories(fromLocal);
        foreach (string aDir in dirs)
        {
          if (!CopyDirectoryToServer(u, pw, aDir, Path.Combine(toCentral, Path.GetFileName(aDir))))
          {
            return false;
          }
        }
        return true;
      }
      catch
      {
        return false;
      }

    }
    public static bool CopyDirectoryFromServer(string fromCentral, string toLocal)
    {
      return CopyDirectoryFromServer(null, null, fromCentral, toLocal);
    }
    public static bool CopyDirectoryFromServer(string u, string pw, string fromCentral, string toLocal)
    {
      if (_co_loc)
      {
        return CopyDirectory(fromCentral, toLocal);
      }

      try
      {
        string[,] aList = Directory(u, pw, fromCentral, "*.*");

        // Directory returns null when nothing matches or no server is reached, so the result then
        // depends on whether the remote folder exists.
        if (aList == null)
        {
          return DirectoryExists(u, pw, fromCentral);
        }
        for (int i = 0;i<aList.GetLength(0);i++)
        {
          string aName = aList[i, 0];
          string aPath = aList[i, 1];
          // The server marks a directory entry with a leading '+' in its name; any other entry is
          // taken as a file. An empty name would throw here and end the whole copy with false.
          if (aName[0] != '+')
          {
            // It is a file 
            CopyFromServer(u, pw, Path.Combine(fromCentral, Path.GetFileName(aPath)), Path.Combine(toLocal, Path.GetFileName(aPath)));
          }
          else
          {
            string aNewDirPath = Path.Combine(toLocal, Path.GetFileName(aPath));
            System.IO.Directory.CreateDirectory(aNewDirPath);
            CopyDirectoryFromServer(u, pw, aPath, aNewDirPath);
          }
         }
         return true;
      }
      catch
      {
         return false;
      }
    }

    /// <summary>
    /// File Operations. Not too tricky, we can create files remotely.
    /// </summary>
    public static bool Delete(string onCentral)
    {
      return Delete(null, null, onCentral);
    }
    public static bool Delete(string u, string pw, string onCentral)
    {
      if (_co_loc)
      {
        try
        {
          File.Delete(onCentral);
          return true;
        }
        catch
        {
          return false;
        }
      }

      _connect();
      if (_srv==null)
      {
        return false;
      }
      int userRef = IAEngineClient.authenticate(_srv, u, pw);
      return _srv.Delete(userRef, onCentral);
    }
    public static bool DeleteDirectory(string onCentral)
    {
      return DeleteDirectory(null, null, onCentral);
    }
    public static bool DeleteDirectory(string u, string pw, string onCentral)
    {
      if (_co_loc)
      {
        try
        {
          System.IO.Directory.Delete(onCentral, true);
          return true;
        }
        catch
        {
          return false;
        }
      }

      _connect();
      if (_srv==null)
      {
        return false;
      }
      int userRef = IAEngineClient.authenticate(_srv, u, pw);
      return _srv.DeleteDirectory(userRef, onCentral);
    }
    public static bool CreateDirectory(string onCentral)
    {
      return CreateDirectory(null, null, onCentral);
    }
    public static bool CreateDirectory(string u, string pw, string onCentral)
    {
      if (_co_loc)
      {
        try
        {
          System.IO.Directory.CreateDirectory(onCentral);
          return true;
        }
        catch
        {
          return false;
        }
      }

      _connect();
      if (_srv==null)
      {
        return false;
      }
      int userRef = IAEngineClient.authenticate(_srv, u, pw);
      return _srv.CreateDirectory(userRef, onCentral);
    }
    /// <summary>
    /// Effectively this creates a named Directory under the central service root,
    /// under a standard named type of folder.
    /// I mean - if, you have a project that you want to store stuff within, used
    /// for an iMaging session, where do you place it.
    /// Generally there is a standard set of sub directories within the root dedicated
    /// to the aspect of the product being run and create for it.
    /// In this case aType is the actual name of the directory beneath the IA_APP, and
    /// that is where our real named object will go.
    /// </summary>
    public static string CreateSpecial(string aType, string subDir)
    {
      return CreateSpecial(null, null, aType, subDir);
    }
    public static string CreateSpecial(string u, string pw, string aType, string subDir)
    {
      _connect();
      if (_srv==null)
      {
        return null;
      }
      // The path is built from the server root on both branches. For example, root F:\iStore, type
      // Sessions and subDir Bob give F:\iStore\Sessions\Bob.
      string aDir = _srv.Root(); // for example this is F:\iStore
      aDir = Path.Combine(aDir, aType);  // and the type is "Sessions":  F:\iStore\Sessions
      aDir = Path.Combine(aDir, subDir); // And the subdirectory is the name of the sub object,
      // a session by the name of Bob: F:\iStore\Sessions\Bob

      if (_co_loc)
      {
        try
        {
          System.IO.Directory.CreateDirectory(aDir);
          return aDir;
        }
        catch
        {
          return null;
        }
      }
      else
      {
        _connect();
        if (_srv==null)
        {
          return null;
        }
        int userRef = IAEngineClient.authenticate(_srv, u, pw);
        // On the remote branch the path is returned whatever CreateDirectory reports, so a
        // non-null result does not prove the folder exists.
        _srv.CreateDirectory(userRef, aDir);
        return aDir;
      }
    }
    public static bool Rename(string onCentral, string toCentral) // FILE OPERATION
    {
      return Rename(null, null, onCentral, toCentral);
    }
    public static bool Rename(string u, string pw, string onCentral, string toCentral) // FILE OPERATION
    {
      if (_co_loc)
      {
        try
        {
          // Directory.Move moves files as well as folders on the same volume, so this local branch
          // serves both.
          System.IO.Directory.Move(onCentral, toCentral);
          return true;
        }
        catch
        {
          return false;
        }
      }

      _connect();
      if (_srv==null)
      {
        return false;
      }
      int userRef = IAEngineClient.authenticate(_srv, u, pw);
      return _srv.Rename(userRef, onCentral, toCentral);
    }
    public static bool CopyFile(string onCentral, string toCentral) // FILE OPERATION
    {
      return CopyFile(null, null, onCentral, toCentral);
    }
    public static bool CopyFile(string u, string pw, string onCentral, string toCentral) // FILE OPERATION
    {
      if (_co_loc)
      {
        try
        {
          File.Copy(onCentral, toCentral, true);
          return true;
        }
        catch
        {
          return false;
        }
      }

      _connect();
      if (_srv==null)
      {
        return false;
      }
      int userRef = IAEngineClient.authenticate(_srv, u, pw);
      return _srv.CopyFile(userRef, onCentral, toCentral);
    }
    public static bool CopyDirectory(string onCentral, string toCentral) // FILE OPERATION
    {
      return CopyDirectory(null, null, onCentral, toCentral);
    }
    public static bool CopyDirectory(string u, string pw, string onCentral, string toCentral) // FILE OPERATION
    {
      if (_co_loc)
      {
        try
        {
          string[] files;
          files = System.IO.Directory.GetFiles(onCentral);
          System.IO.Directory.CreateDirectory(toCentral);
          foreach (string asFile in files)
          {
            File.Copy(asFile, Path.Combine(toCentral, Path.GetFileName(asFile)), true);
          }
          string[] dirs;
          dirs = System.IO.Directory.GetDirectories(onCentral);
          foreach (string aDir in dirs)
          {
            CopyDirectory(aDir, Path.Combine(toCentral, Path.GetFileName(aDir)));
          }
          return true;
        }
        catch
        {
          return false;
        }
      }

      _connect();
      if (_srv==null)
      {
        return false;
      }
      int userRef = IAEngineClient.authenticate(_srv, u, pw);
      return _srv.CopyDirectory(userRef, onCentral, toCentral);
    }
    public static string[] GetFileAttributes(string onCentral) // RETURNS creation time, access time, mod time
    {
      return GetFileAttributes(null, null, onCentral);
    }
    public static string[] GetFileAttributes(string u, string pw, string onCentral) // RETURNS creation time, access time, mod time
    {
      if (_co_loc)
      {
        try
        {
          // The order is creation, last access, last write, formatted with the current culture's
          // DateTime.ToString, to match the three strings the remote call returns.
          string[] properties = {
            File.GetCreationTime(onCentral).ToString(), 
            File.GetLastAccessTime(onCentral).ToString(), 
            File.GetLastWriteTime(onCentral).ToString()
          };
          return properties;
        }
        catch
        {
          return null;
        }
      }

      _connect();
      if (_srv==null)
      {
        return null;
      }
      int userRef = IAEngineClient.authenticate(_srv, u, pw);
      return _srv.GetFileAttributes(userRef, onCentral);
    }
    public static bool DirectoryExists(string onCentral)
    {
      return DirectoryExists(null, null, onCentral);
    }
    public static bool DirectoryExists(string u, string pw, string onCentral)
    {
      if (_co_loc)
      {
        try
        {
          return System.IO.Directory.Exists(onCentral);
        }
        catch
        {
          return false;
        }
      }

      _connect();
      if (_srv==null)
      {
        return false;
      }
      // Any failure in authentication or in the remote call is reported as "does not exist".
      try
      {
        int userRef = IAEngineClient.authenticate(_srv, u, pw);
        return _srv.DirectoryExists(userRef, onCentral);
      }
      catch
      {
        return false;
      }
    }
    public static bool FileExists(string onCentral)
    {
      return FileExists(null, null, onCentral);
    }
    public static bool FileExists(string u, string pw, string onCentral)
    {
      if (_co_loc)
      {
        try
        {
          return File.Exists(onCentral);
        }
        catch
        {
          return false;
        }
      }

      _connect();
      if (_srv==null)
      {
        return false;
      }
      try
      {
        int userRef = IAEngineClient.authenticate(_srv, u, pw);
        return _srv.FileExists(userRef, onCentral);
      }
      catch
      {
        return false;
      }
    }
    /// <summary>
    /// Changing this affects only NeedCopy temp paths made after the change. Files already handed
    /// out keep their old location.
    /// </summary>
    public static string TempBase
    {
      get
      {
        return _TempBase;
      }
      set
      {
        _TempBase = value;
      }
    }

  }
}
