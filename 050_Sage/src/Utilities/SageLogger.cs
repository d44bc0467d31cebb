using System;
using System.IO;
using Sage.ExceptionHandling;

namespace Sage.Utilities
{
    /// <summary>
    /// The add-in's log file. Log writes only when the debug level is 1 or more, LogF always; handled
    /// exceptions are always written. A file over aMaxLogSize KB is moved to .1 (.1 to .2 ...), keeping
    /// aMaxLogHistory old files.
    /// </summary>
    public class SageLogger
    {
        private readonly string fFileName;
        private readonly int fDebugLevel;
        private readonly int fMaxLogSize;
        private readonly int fMaxLogHistory;
        private readonly object fLock = new object();

        public SageLogger(string aFileName, int aDebugLevel, int aMaxLogSize, int aMaxLogHistory)
        {
            fFileName = aFileName;
            fDebugLevel = aDebugLevel;
            fMaxLogSize = aMaxLogSize;
            fMaxLogHistory = aMaxLogHistory;
        }

        public string FileName { get { return fFileName; } }

        public void Log(string aCode, string aMessage)
        {
            if (fDebugLevel >= 1) Write(aCode, aMessage);
        }

        public void LogF(string aCode, string aMessage)
        {
            Write(aCode, aMessage);
        }

        public void HandleException(string aCode, Exception aException)
        {
            HandleException(aCode, aException, SageExceptionImportanceLevel.ilAsInSourceException);
        }

        public void HandleException(string aCode, Exception aException, SageExceptionImportanceLevel aImportanceLevel)
        {
            SageAdvException lAdv = aException as SageAdvException;
            if (aImportanceLevel == SageExceptionImportanceLevel.ilAsInSourceException)
                aImportanceLevel = lAdv != null ? lAdv.ImportanceLevel : SageExceptionImportanceLevel.ilMajorError;
            Write(aCode, (aImportanceLevel == SageExceptionImportanceLevel.ilMajorError ? "ERROR " : "WARNING ")
                + (lAdv != null ? lAdv.ExceptionNumber + " " : "") + aException.GetType().Name + ": " + aException.Message
                + (fDebugLevel >= 2 ? Environment.NewLine + aException.StackTrace : ""));
        }

        private void Write(string aCode, string aMessage)
        {
            lock (fLock)
            {
                FileInfo lFile = new FileInfo(fFileName);
                if (lFile.Exists && lFile.Length > fMaxLogSize * 1024L)
                {
                    for (int i = fMaxLogHistory - 1; i >= 1; i--)
                        if (File.Exists(fFileName + "." + i)) File.Copy(fFileName + "." + i, fFileName + "." + (i + 1), true);
                    if (fMaxLogHistory > 0) File.Copy(fFileName, fFileName + ".1", true);
                    File.Delete(fFileName);
                }
                File.AppendAllText(fFileName, DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss.fff") + " [" + System.Threading.Thread.CurrentThread.ManagedThreadId + "] " + aCode + ": " + aMessage + Environment.NewLine);
            }
        }
    }
}
