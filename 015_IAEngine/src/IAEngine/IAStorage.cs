/*
 * Keeps engine files in the user's isolated storage for this assembly, one directory per
 * IA_File_Types member named after that member, so a report file lands at a path like
 * FTYPE_REPORTS/name. Files are created through MakeStoreFile, which writes an 8-byte tick
 * timestamp at the head, and opened for reading through OpenStoreFile, which reads past it, so the
 * public reads and writes deal only in payload. COM callers get a stream back as a plain object
 * from WriteToStore or ReadFromStore, pass it to StringToStore, BufferFromStore or
 * StringFromStore, and finish with CloseStore. Failures go to IAReport.__e with a code and
 * message.
 */
using System;
using System.Collections;
using System.IO;
using System.IO.IsolatedStorage;
using System.Text;
using System.Runtime.InteropServices;

using IAEngine.IAEngineEnum;

namespace IAEngine
{
  [ComVisible(true)]
  [ClassInterface(ClassInterfaceType.AutoDual)]
  public class IAStorage
  {
      /// <summary>
      /// Member names double as directory names, so renaming a member makes files under the old
      /// name unreachable here; FTYPE_TEMPLATE through FTYPE_AUDIT_TRAILS take the values 0 to 10
      /// and the last three are pinned to 20, 21 and 22.
      /// </summary>
      public enum IA_File_Types { FTYPE_TEMPLATE, 
                                  FTYPE_MODELS, 
                                  FTYPE_DATA_LOADING, 
                                  FTYPE_DATA_ENTRY, 
                                  FTYPE_REPORTS, 
                                  FTYPE_PIVOT_TABLES, 
                                  FTYPE_BRIEFING_BOOKS, 
                                  FTYPE_APPLICATIONS, 
                                  FTYPE_GENERAL, 
                                  FTYPE_GRAPHICS, 
                                  FTYPE_AUDIT_TRAILS, 
                                  FTYPE_NAMED_SETS = 20, 
                                  FTYPE_CALCULATED_MEMBERS = 21, 
                                  FTYPE_CUBES_WIP = 22 };

        /// <summary>
        /// Carries the timestamp read from a store file's header for DebugStore; Timestamp formats
        /// it with DateTime.ToString under the current culture.
        /// </summary>
        internal struct _FileInfo
        {
            private DateTime d;

            internal _FileInfo(DateTime _d) { d = _d; }

            internal String Timestamp { get { return d.ToString(); } }
        }


      /// <summary>
      /// Per-user, per-assembly store opened once in the constructor and shared by every method;
      /// all paths below are relative to it.
      /// </summary>
      private IsolatedStorageFile _isoStore;

      public IAStorage()
      {
           _isoStore = IsolatedStorageFile.GetUserStoreForAssembly();
      }

      /// <summary>
      /// Returns the directory with a trailing slash even when creation failed and __e returned, so
      /// callers go on to build a file path under it.
      /// </summary>
      private string CreateDirectory(String aDirName)
      {
          try
          {
              _isoStore.CreateDirectory(aDirName);
          }
          catch (Exception ex)
          {
              {
                  object[] _reportParams = new object[] 
            { 
                ex,
                this,
                IAExceptionCodes.IA_TXT_EX_STOREDIR,
                "IAStorage - Create Directory",
                "Fails to create directory in storage",
                true
            };

              IAReport.__e(_reportParams);
          }
          }

          return (aDirName + "/");
      }

      private string CreateDirectory(IA_File_Types aFileType)
      {
          return CreateDirectory(aFileType.ToString());
      }

      /// <summary>
      /// Only builds the directory prefix without touching storage, so reads, deletes and listings
      /// create no directories.
      /// </summary>
      private string ChangeDirectory(String aDirName)
      {
          return (aDirName + "/");
      }

      private string ChangeDirectory(IA_File_Types aFileType)
      {
          return ChangeDirectory(aFileType.ToString());
      }

      /// <summary>
      /// Copies a disk file into the store, so the stored copy is the 8-byte timestamp followed by
      /// the source bytes; an existing store file of that name is replaced because MakeStoreFile
      /// opens with FileMode.Create.
      /// </summary>
      public void WriteFileToStore(String srcFileName, String toStoreName, IA_File_Types isType)
      {
         try {
            IsolatedStorageFileStream outputStream = MakeStoreFile(toStoreName, isType);

            FileStream inFStream = new FileStream(srcFileName, FileMode.Open, FileAccess.Read, FileShare.Read);
            BinaryReader inFStreamReader = new BinaryReader(inFStream);
      
            {
               int fileBytesSize = 0;
               // Reaching the end of the source stream ends the 4096-byte chunked copy.
               while (inFStream.Position < inFStream.Length)
               {
                   // ReadBytes returns up to 4096 bytes, so a 10000-byte source is copied as 4096,
                   // 4096 and 1808.
                   byte[] bytes = inFStreamReader.ReadBytes(4096);
                   outputStream.Write(bytes, 0, bytes.Length);
                   fileBytesSize += bytes.Length;
               }

              outputStream.Flush();
              outputStream.Close();
              inFStream.Close();
            }
         } catch (Exception e) {
            
            {
                object[] _reportParams = new object[] 
            { 
                e,
                this,
                IAExceptionCodes.IA_TXT_EX_WRITESTORE,
                "IAStorage - Writing to store",
                "Error in writing file to store",
                true
            };

              IAReport.__e(_reportParams);
              }
 
         }
      }

      /// <summary>
      /// Opens a new store file for streaming writes and returns it as an object for COM callers;
      /// the stream is already past the timestamp header, and it is null if MakeStoreFile reported
      /// a failure and returned.
      /// </summary>
      public object WriteToStore(String toStoreName, IA_File_Types asType)
      {
          IsolatedStorageFileStream outputStream = null;

          try
          {
              outputStream = MakeStoreFile(toStoreName, asType);
          }
          catch (Exception e)
          {
              {
                  object[] _reportParams = new object[] 
            { 
                e,
                this,
                IAExceptionCodes.IA_TXT_EX_WRITESTORE,
                "IAStorage - Writing to store",
                "Error opening store file for write",
                true
            };

              IAReport.__e(_reportParams);
          }

         }

         return outputStream;
      }


      /// <summary>
      /// Writes the string as UTF-8 with no length prefix and no byte-order mark, so
      /// StringFromStore recovers it by reading to the end of the stream.
      /// </summary>
      public void StringToStore(String aString, object aRef)
      {
         UTF8Encoding encoding = new UTF8Encoding();
         byte[] bytes = encoding.GetBytes(aString);
         ((IsolatedStorageFileStream)aRef).Write(bytes, 0, bytes.Length);
      }

      /// <summary>
      /// Stores DateTime.Now.Ticks as 8 bytes in the machine's byte order; ReadTimestampFromStore
      /// turns them back with BitConverter.ToInt64.
      /// </summary>
      private void WriteTimestampToStore(IsolatedStorageFileStream outs)
      {
          byte[] tsbytes = System.BitConverter.GetBytes(DateTime.Now.Ticks);
          outs.Write(tsbytes, 0, tsbytes.Length);
      }

      /// <summary>
      /// Flushes and closes a stream obtained from WriteToStore or ReadFromStore; the cast fails
      /// for any other object.
      /// </summary>
      public void CloseStore(object aRef)
      {
         ((IsolatedStorageFileStream)aRef).Flush();
         ((IsolatedStorageFileStream)aRef).Close();
      }

      /// <summary>
      /// Copies a store file's payload out to a disk file, replacing any file already at
      /// toFileName; the timestamp header stays behind because OpenStoreFile has already read past
      /// it.
      /// </summary>
      public void ReadFileFromStore(String toFileName, String fromStoreFile, IA_File_Types asType)
      {
        try {
            IsolatedStorageFileStream inputStream = OpenStoreFile(fromStoreFile, asType);

            FileStream outFStream = new FileStream(toFileName, FileMode.Create, FileAccess.Write, FileShare.Write);
            BinaryWriter outFStreamWriter = new BinaryWriter(outFStream);

            {
                int totalBytes = 0;

                Boolean hasData = true;
                byte[] bytes = new byte[4096];

                // The loop ends only after a read returns 0, so a 5000-byte payload is read as
                // 4096, 904 and a final 0 whose empty write changes nothing.
                do
                {
                    int chunkSize = inputStream.Read(bytes, 0, 4096);
                    totalBytes += chunkSize;
                    outFStreamWriter.Write(bytes, 0, chunkSize);

                    hasData = (chunkSize > 0);
                } while (hasData);


                outFStreamWriter.Flush();
                outFStreamWriter.Close();
                inputStream.Close();
            }
         } catch (Exception e) {
            {
                object[] _reportParams = new object[] 
            { 
                e,
                this,
                IAExceptionCodes.IA_TXT_EX_READSTORE,
                "IAStorage - Reading from store",
                "Error in reading a file from store to an out file",
                true
            };

              IAReport.__e(_reportParams);
          }
 
         }
      }

      /// <summary>
      /// Reads the 8-byte header at the current position, which must be the start of the file; when
      /// the read does not return 8 bytes it throws IAException with IA_TXT_ERR_BADSTORE instead of
      /// going through IAReport.__e.
      /// </summary>
      private DateTime ReadTimestampFromStore(IsolatedStorageFileStream ins) {
          byte[] tsbytes = new byte[8];
          DateTime timestamp = DateTime.Now;

          if (ins.Read(tsbytes, 0, 8) != 8) {

              {
                  object[] _reportParams = new object[] 
            { 
                null,
                this,
                IAExceptionCodes.IA_TXT_ERR_BADSTORE,
                "IAStorage - Read file corrupt",
                "Checking date time in storage file"
            };

                  throw new IAException(_reportParams, "Reading a store file - unable to read timestamp");

              }
          }

          timestamp = new System.DateTime(System.BitConverter.ToInt64(tsbytes, 0));
          return timestamp;
      }

      /// <summary>
      /// Opens dname/fname directly, without the type-based path helpers, reads only the timestamp
      /// header and closes the file again; DebugStore feeds it names from a directory listing.
      /// </summary>
      private _FileInfo ReadFileInfo(String fname, String dname)
      {
          IsolatedStorageFileStream fstream = new IsolatedStorageFileStream(dname + "/" + fname, FileMode.Open, _isoStore);

          _FileInfo i = new _FileInfo(ReadTimestampFromStore(fstream));

          fstream.Close();

          return i;
      }

      /// <summary>
      /// Returns a stream positioned just after the timestamp, or null when opening failed and __e
      /// returned; pair it with BufferFromStore or StringFromStore and then CloseStore.
      /// </summary>
      public object ReadFromStore(String fromStoreFile, IA_File_Types asType)
      {
         IsolatedStorageFileStream inputStream = OpenStoreFile(fromStoreFile, asType);;
         
         return inputStream;
      }

      /// <summary>
      /// Reads up to aLen bytes into the start of aBuffer and returns the count read, 0 once the
      /// payload is exhausted.
      /// </summary>
      public int BufferFromStore(object aRef, byte[] aBuffer, int aLen)
      {
          return ((IsolatedStorageFileStream)aRef).Read(aBuffer, 0, aLen);
      }

      /// <summary>
      /// Rebuilds a UTF-8 string written by StringToStore, reading from the stream's current
      /// position.
      /// </summary>
      public void StringFromStore(out String aString, object aRef)
      {
          aString = "";

          byte[] bytes = new byte[4096];
          int bytesRead = 4096;

          UTF8Encoding encoding = new UTF8Encoding();
          System.Text.StringBuilder s = new StringBuilder();
          // One Decoder for all chunks keeps a multibyte character split across a 4096-byte
          // boundary intact instead of breaking it into replacement characters.
          Decoder decoder = encoding.GetDecoder();
          // Reading continues while the previous read filled the whole buffer: a 5000-byte payload
          // is read as 4096 then 904 and stops; an 8192-byte payload needs a third read that
          // returns 0.
          while (bytesRead == 4096)
          {
              bytesRead = BufferFromStore(aRef, bytes, bytesRead);
              char[] chars = new char[decoder.GetCharCount(bytes, 0, bytesRead)];
              decoder.GetChars(bytes, 0, bytesRead, chars, 0);
              s.Append(chars);
          }

          aString = s.ToString();
      }

      /// <summary>
      /// Opens an existing file under the type's directory and consumes its timestamp header so
      /// callers start at the payload; a missing file or a short header, including the IAException
      /// from ReadTimestampFromStore, lands in the catch.
      /// </summary>
      private IsolatedStorageFileStream OpenStoreFile(String aName, IA_File_Types asType)
      {
        try
        {
            String src_dir_name = ChangeDirectory(asType);
            String src_file_name = src_dir_name + aName;

            IsolatedStorageFileStream inputStream = new IsolatedStorageFileStream(src_file_name, FileMode.Open, _isoStore);

            ReadTimestampFromStore(inputStream);

            return inputStream;
         }
         catch (Exception e)
         {
             {
                 object[] _reportParams = new object[] 
            { 
                e,
                this,
                IAExceptionCodes.IA_TXT_EX_READSTOREFILE,
                "IAStorage - Reading from store",
                "Error in opening a file in store",
                true
            };

                 IAReport.__e(_reportParams);
                 // Reached only if __e returns; callers then receive null instead of a stream.
                 return null;
             }
         }
      }

      /// <summary>
      /// Creates the type's directory, then creates or truncates the named file and writes the
      /// timestamp header, so each file made here starts with 8 bytes of ticks.
      /// </summary>
      private IsolatedStorageFileStream MakeStoreFile(String aName, IA_File_Types asType)
      {
        try
        {
            String src_dir_name = CreateDirectory(asType);
            String src_file_name = src_dir_name + aName;

            IsolatedStorageFileStream outputStream = new IsolatedStorageFileStream(src_file_name, FileMode.Create, _isoStore);

            WriteTimestampToStore(outputStream);

            return outputStream;
        }
        catch (Exception e)
        {
            {
                object[] _reportParams = new object[] 
            { 
                e,
                this,
                IAExceptionCodes.IA_TXT_EX_MAKESTOREFILE,
                "IAStorage - Writing to store",
                "Error in creating a file in store",
                true
            };

                IAReport.__e(_reportParams);
                return null;
            }
         }
      }

      /// <summary>
      /// Deletes at the same type-directory path that reads use, built by ChangeDirectory.
      /// </summary>
      public void DeleteFile(String aFileName, IA_File_Types isType)
      {
         try {
            String aPath = this.ChangeDirectory(isType) + aFileName; 
            _isoStore.DeleteFile(aPath);
         } catch (Exception e) {
           {
                object[] _reportParams = new object[] 
            { 
                e,
                this,
                IAExceptionCodes.IA_TXT_EX_BADDELETE,
                "IAStorage - Delete store file",
                "Error trying to delete a store file",
                true
            };

              IAReport.__e(_reportParams);
          }
 
         }
      }

      /// <summary>
      /// Copies the payload of aFileName into a freshly created file named aNewName in the same
      /// type directory, which gets a new timestamp header; the copy loop ends on a zero-length
      /// read as in ReadFileFromStore.
      /// </summary>
      public void RenameFile(String aFileName, String aNewName, IA_File_Types isType)
      {
         try {
            IsolatedStorageFileStream inputStream = (IsolatedStorageFileStream)this.ReadFromStore(aFileName, isType);
            IsolatedStorageFileStream outputStream = this.MakeStoreFile(aNewName, isType);
            {
               int totalBytes = 0;

               Boolean hasData = true;
               byte[] bytes = new byte[4096];

               do 
               {
                 int chunkSize = inputStream.Read(bytes, 0, 4096);
                 totalBytes += chunkSize;
                 outputStream.Write(bytes, 0, chunkSize);

                 hasData = (chunkSize > 0);
               } while (hasData);

               outputStream.Flush();
               outputStream.Close();
               inputStream.Close();
            }
         } catch (Exception e) {
            
            {
                object[] _reportParams = new object[] 
            { 
                e,
                this,
                IAExceptionCodes.IA_TXT_EX_BADMOVE,
                "IAStorage - Rename store file",
                "Error trying to rename a store file",
                true
            };

              IAReport.__e(_reportParams);
          }
 
         }
      }

      /// <summary>
      /// Counts the files in the type's directory with a * pattern; GetItemAt lists the same way,
      /// so indexes below this count address that listing.
      /// </summary>
      public int GetCount(IA_File_Types ofType) {
         String src_dir_name = ChangeDirectory(ofType);
         String[] listOfFile = _isoStore.GetFileNames(src_dir_name + "*");
         return listOfFile.Length;
      }

      /// <summary>
      /// Re-lists the directory on each call and returns null for an index at or past the end of
      /// that listing.
      /// </summary>
      public String GetItemAt(IA_File_Types ofType, int anIndex) {
         String src_dir_name = ChangeDirectory(ofType);
         String[] listOfFile = _isoStore.GetFileNames(src_dir_name + "*");
         if (anIndex >= listOfFile.Length) 
            return null;
         return listOfFile[anIndex];
      }

      /// <summary>
      /// Counts the top-level directories in the store.
      /// </summary>
      public int GetDirCount()
      {
          String[] listOfFile = _isoStore.GetDirectoryNames("*");
          return listOfFile.Length;
      }

      public String GetDirItemAt(int anIndex)
      {
          String[] listOfFile = _isoStore.GetDirectoryNames("*");
          if (anIndex >= listOfFile.Length)
              return null;
          return listOfFile[anIndex];
      }

      /// <summary>
      /// Writes each top-level directory and, indented beneath it, each file's name with its header
      /// timestamp to IADebug; a file with a short header makes ReadFileInfo throw IAException out
      /// of this method.
      /// </summary>
      public void DebugStore()
      {
          String[] listOfDir = _isoStore.GetDirectoryNames("*");
          System.Collections.ArrayList iList = new System.Collections.ArrayList(listOfDir);

          foreach (String dname in iList)
          {
              IADebug.WriteLine(dname + "/");

              String[] listOfFiles = _isoStore.GetFileNames(dname + "/*");
              System.Collections.ArrayList fList = new System.Collections.ArrayList(listOfFiles);

              foreach (String fname in fList)
              {
                  _FileInfo fi = this.ReadFileInfo(fname, dname);

                  IADebug.WriteLine("\t {0} : {1}",
                      fname,
                      fi.Timestamp);
              }
          }
      }
  }
}
