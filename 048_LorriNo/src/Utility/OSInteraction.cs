/*
 * Works out once, in a static constructor, which group of Windows versions is running, and opens
 * the matching task-scheduling tool for it. The constructor sets Group and both paths before any
 * member is used. LaunchTaskScheduler picks a launcher by Group, and each launcher passes its path
 * to Launch, which reports failure in a message box instead of throwing.
 */
using System;
using System.IO;
using System.Diagnostics;
using System.Windows.Forms;

namespace LorriNo.Utility {

   
    public static class OSInteraction {
        
        /// <summary>
        /// Every path is resolved once here. Without SYSTEMROOT (not Windows) the Windows folder,
        /// empty there, stands in, so the class still initializes.
        /// </summary>
        static OSInteraction() {
            OperatingSystem os = Environment.OSVersion;
            if (os.Platform == PlatformID.Win32NT) {
                // Only the major version is checked, so 6.1, 6.2 and 6.3 also fall into the Vista
                // group.
                switch (os.Version.Major) {
                    case 5:
                        Group = OperatingSystemGroup.XP_Server2003;
                        break;
                    case 6:
                        Group = OperatingSystemGroup.Vista_Server2008;
                        break;
                    default:
                        Group = OperatingSystemGroup.Other;
                        break;
                }
            } else {
                Group = OperatingSystemGroup.Other;
            }

            // The ?? fallback applies only when the variable is unset, not when it is set to an
            // empty value.
            string sysroot = Environment.GetEnvironmentVariable("SYSTEMROOT") ?? Environment.GetFolderPath(Environment.SpecialFolder.Windows);

            TasksFolderPath = Path.Combine(sysroot, "Tasks");
            // The backslash stays inside the combined string, so this path keeps Windows
            // separators on any platform.
            SchedulerPath = Path.Combine(sysroot, @"System32\taskschd.msc");
        }
        
        public static readonly OperatingSystemGroup Group;
        
        private static readonly string TasksFolderPath;
        private static readonly string SchedulerPath;

        public static void LaunchTaskScheduler() {
            switch (Group) {
                case OperatingSystemGroup.XP_Server2003:
                    LauchXPGroupTaskScheduler();
                   break;
                case OperatingSystemGroup.Vista_Server2008:
                    LaunchVistaGroupTaskScheduler();
                    break;
                default:
                    // Any group without a known tool ends here, and the message shows the detected
                    // OS version.
                    string message = String.Format("Please consult the documentation on how to schedule tasks for your operating system{0}Your System: {1}", Environment.NewLine, Environment.OSVersion);
                    MessageBox.Show(message);
                    break;
            }
        }

        private static void LauchXPGroupTaskScheduler() {
            Launch(TasksFolderPath);
        }

        private static void LaunchVistaGroupTaskScheduler() {
            Launch(SchedulerPath);
        }

        private static void Launch(string path) {
            try {
                Process.Start(path);
            }
            catch (Exception e) {
                // Formatting the exception uses its ToString, so the box shows the type, message
                // and stack trace.
                MessageBox.Show(String.Format("Could not launch task scheduler:{0}{1}", Environment.NewLine, e));
            }
        }




    }
}
