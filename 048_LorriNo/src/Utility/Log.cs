using System;
using System.Diagnostics;

namespace LorriNo.Utility
{
    public enum LogEntryType
    {
        Information,
        Error,
    }

    public enum LogEntrySource
    {
        /// <summary>The log file: whatever trace listener the program has attached.</summary>
        File,
    }

    /// <summary>
    /// Writes the BI tools' log entries. File entries go to the trace listeners, so a program
    /// that attaches a listener on its log file (as the scheduled update does) gets them there.
    /// </summary>
    public static class Log
    {
        public static void WriteEntry(string message, LogEntryType type, LogEntrySource source)
        {
            Trace.WriteLine(string.Format("{0:yyyy-MM-dd HH:mm:ss} {1}: {2}", DateTime.Now, type, message));
            Trace.Flush();
        }
    }
}
