/*
 * Declares a server contract with no COM attributes, covering a two-step authentication handshake
 * and then file work. That work includes directory listing, file search, claims held per session,
 * chunked transfers and file and directory operations. Most file calls take the int yref that the
 * first handshake step returns through its out parameter. Transfers are named in Begin, repeated
 * read or write, End order, and each End call receives a long total length.
 */
using System.Web.Services;
using System.Collections;
using System.IO;
using System.Security.Principal;
namespace IAEngineServer
{
    public interface IIAEngineServer
    {
        /// <summary>
        /// Sets yref through its out parameter, and AcceptClientResponse then takes that same yref
        /// to finish the handshake.
        /// </summary>
        byte[] AcceptAuthenticateRequest( byte[] authenticateRequest, string u, string pw, out int yref );
        byte[] AcceptClientResponse( byte[] clientResponse, int yref );
        string Url { get;set;}
        string WhoAreYou();
        string WhereAreYou();
        int WhatPort();
        int UpdateCount{ get; }
        /// <summary>
        /// Exposes the same count as the UpdateCount property, in method form.
        /// </summary>
        int GetUpdateCount();
        string Root();
        string Root (string s);
        string BaseRoot();
        int Directory(int yref, string at, string aPattern, out string[] a, out string[] b);
        int FindFiles(int yref, string aPattern, out string[] aListOf);
        /// <summary>
        /// Links a file path to a session ID; SessionEnd takes a session ID, while Resolve and
        /// Release take an int reference.
        /// </summary>
        int ClaimAndHold(int yref, string aFilePath, string aSessionId);
        string Resolve(int aRef);
        void Release(int aRef);
        void SessionEnd(string aSessionId);
        int BeginUpload(int yref, string aFilePath);
        /// <summary>
        /// Hands bytes to the caller through the out array, whereas DownloadWrite below takes a
        /// byte array and a length.
        /// </summary>
        int UploadRead(int aRef, int length, out byte[] b);
        bool EndUpload (int aRef, long totalLength);
        int BeginDownload(int yref, string aFilePath);
        bool DownloadWrite(int aRef, byte[] b, int length);
        bool EndDownload(int aRef, long totalLength);
        bool Delete(int yref, string onCentral);
        bool DeleteDirectory(int yref, string onCentral);
        bool CreateDirectory(int yref, string onCentral);
        bool Rename(int yref, string onCentral, string toCentral);
        bool CopyFile(int yref, string onCentral, string toCentral);
        bool CopyDirectory(int yref, string onCentral, string toCentral);
        string[] GetFileAttributes(int yref, string onCentral);
        bool DirectoryExists(int yref, string onCentral);
        bool FileExists(int yref, string onCentral);
        System.Collections.ArrayList StateOfFiles{ get; }
    }
}
