/*
 * An exception type and static logging helpers that forward to the IALog client, plus a lookup of
 * extra message text for an error code. Nearly every helper swallows its own logging failures so
 * logging cannot interrupt the caller. The one intended exception path is __e with an argument
 * array whose throw flag is set, which raises IAException carrying that array. IADebug decides
 * once, when the type is first used, whether debug output is wanted.
 */
using System;
using System.Diagnostics;
using System.IO;

using EltaTix;
using GalteTixType = EltaTix.GalteTixType;
using IAEngine.IAEngineRx;
using IAEngineRx = IAEngine.IAEngineRx;
using IAEngine.IAEngineEnum;
using IAEngine.IAMetadata;

namespace IAEngine
{
    /// <summary>
    /// Exception for IA based processes. These exceptions may be thrown after logging has been invoked.
    /// </summary>
    public class IAException : Exception
    {
        /// <summary>
        /// The argument array this exception was raised with, exposed through detail.
        /// </summary>
        object[] _a;
        internal IAException(object[] a, string newReason)
            : base(newReason)
        {
            _a = a;
        }

        internal object[] detail
        {
            get
            {
                return _a;
            }
        }

    }

    public class IAReport
    {
        static string _more_info_file = Path.Combine("Messages", "Terminology.txt");
        static IAMsgLayoutRx _IAMsgLayoutRx = new IAMsgLayoutRx();

        /// <summary>
        /// Chooses the source label by whether the process runs as a server.
        /// </summary>
        public static void LogSource()
        {
            LogSource(((IAServiceCore.IAService.WeAreServer()) ? "XL Server Client" : "XL Client"));
        }

        public static void LogSource(string s)
        {
            DrameVo.IALog.Source = s;
        }

        public static void Log(string s)
        {
            try
            {
                DrameVo.IALog.SendInfo(s);
            }
            catch { }
        }

        /// <summary>
        /// Appends the process's virtual, paged, working-set and private memory sizes to the given
        /// label, e.g. "Memory stat : VM =... : Page =... : WS =... : PRV =...", and sends it as a
        /// statistic.
        /// </summary>
        public static void Memory(string s)
        {
            try
            {
                Process p = Process.GetCurrentProcess();
                string m = s;
                m += " : VM =";
                m += p.VirtualMemorySize.ToString();
                m += " : Page =";
                m += p.PagedMemorySize.ToString();
                m += " : WS =";
                m += p.WorkingSet.ToString();
                m += " : PRV =";
                m += p.PrivateMemorySize.ToString();
                DrameVo.IALog.Stat(m);
            }
            catch { }
        }

        public static void Memory()
        {
            Memory("Memory stat");
        }

        /// <summary>
        /// Exception reporting facility. The exception is passed to the
        /// logging client together with the given text.
        /// </summary>
        /// <param name="s">Provides somewhere IA reporting</param>
        /// <param name="e">Exception to report</param>
        public static void __e(string s, Exception e)
        {
            try
            {
                DrameVo.IALog.SendException(s, e);
            }
            catch { }
        }

        /// <summary>
        /// Called by __IA__ if an exception is being logged.
        /// </summary>
        /// <param name="a">__IA__ information.</param>
        public static void __e(params object[] a)
        {
            // The inner try swallows logging errors, and the finally still runs the throw check,
            // so the exception is raised even when logging fails.
            try
            {
                try
                {
                    DrameVo.IALog.SendException(a);
                }
                catch { }
            }
            finally
            {
                // Requires at least six elements, with a[0] an Exception and a[5] convertible to
                // bool; a true flag throws IAException whose message quotes a[0]'s message and
                // whose detail is the whole array.
                if (Convert.ToBoolean(a[5]))
                    throw new IAException(a, String.Format("Exception {0} written to logging", ((Exception)a[0]).Message));
            }
        }

        /// <summary>
        /// Scans the terminology file line by line; a line that splits into exactly five fields,
        /// with the second field equal to the code's enum name, supplies its fourth field as the
        /// message. A missing file, a read error or no match all give the default text.
        /// </summary>
        static string _more_info(IAExceptionCodes aCode)
        {
            StreamReader sr = null;
            string rq = aCode.ToString();
            string msg = "No further information available";
            try
            {
                string mf = IAServiceCore.IAService.FindFile(_more_info_file, true);
                FileStream fs = new FileStream(mf, FileMode.Open, FileAccess.Read, FileShare.Read);
                sr = new StreamReader(fs);

                while (sr.Peek() > -1)
                {
                    string s = sr.ReadLine();
                    string[] p = _IAMsgLayoutRx.Split(s);

                    if (p.Length == 5 && p[1] == rq)
                    {
                        msg = p[3];
                        break;
                    }
                }
            }

            catch { }
            finally
            {
                // Closing the reader in finally also closes the FileStream it wraps.
                if (sr != null)
                    sr.Close();
            }

            return msg;
        }
    }

    public class IADebug
    {
        /// <summary>
        /// Evaluated once in the static initializer, so a later change to the logging client's
        /// debug level is not seen.
        /// </summary>
        static bool debugMode = DrameVo.IALog.ClientWillLog(GalteTixType.DBUG);
        
        public static void WriteLine(string s, params object[] a)
        {
            try
            {
                if (debugMode)
                {
                    // Formatting happens only when debug is on, so the format arguments cost
                    // nothing otherwise; a bad format string is swallowed by the catch.
                    string msg = String.Format(s, a);
                    DrameVo.IALog.Debug(msg);
                }
            }
            catch { }
        }

        /// <summary>
        /// This parameterless overload writes nothing.
        /// </summary>
        public static void WriteLine() { }

        public static void Write(string s, params object[] a)
        {
            IADebug.WriteLine(s, a);
        }

        public static void WriteMDX(string _mdx)
        {
            try
            {
                DrameVo.IALog.MDX(_mdx);
            }
            catch { }
        }

        public static void WriteMDXSchema(string _mdx)
        {
            WriteMDXSchema(_mdx, false);
        }

        public static void WriteMDXSchema(string _mdx, bool hit)
        {
            try
            {
                DrameVo.IALog.MDXSchema(_mdx, hit);
            }
            catch { }
        }

        internal static void WriteSchema(IABaseMembers.IA_TREEOPS op, string opOn)
        {
            try
            {
                DrameVo.IALog.Schema(op.ToString(), opOn);
            }
            catch { }
        }

        /// <summary>
        /// Unlike the other helpers this one has no try/catch, so a logging failure reaches the
        /// caller.
        /// </summary>
        public static void LogInfo(string message, string fromMethod)
        {
            if (debugMode)
                DrameVo.IALog.SendInfo(message, fromMethod);
        }

    }
}
