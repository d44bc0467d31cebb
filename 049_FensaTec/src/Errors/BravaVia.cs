using System;
using System.Diagnostics;
using System.Text;
using System.Threading;

namespace FensaTec.Errors
{
    /// <summary>
    /// Collects timestamped trace lines in memory, tagged with the current process and thread ids.
    /// The collected lines can be read through StackTrace.
    /// </summary>
    internal class BravaVia
    {
        // Private variables
        private StringBuilder stack = new StringBuilder();
        /// <summary>
        /// Process and thread ids are taken once at construction, so lines added later from another
        /// thread still carry the creating thread's id.
        /// </summary>
        private int processId;
        private int threadId;

        public BravaVia()
        {
            processId = Process.GetCurrentProcess().Id;
            threadId = Thread.CurrentThread.ManagedThreadId;
        }

        public void AddTrace(string message)
        {
            // Example line: "Jan 5 2024 14:03:07.125 4120    7   5 message"; the fixed "5" field
            // and the spacing are part of the format.
            stack.AppendLine(DateTime.Now.ToString("MMM d yyyy HH:mm:ss.fff") + " " + processId.ToString() + "    "+ threadId.ToString()+"   5 "+ message);
        }

        public void Dispose()
        {
        }

        public string StackTrace
        {
            get { return stack.ToString(); }
        }
    }
}
