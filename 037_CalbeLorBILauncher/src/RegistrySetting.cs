using System;
using System.IO;
using Microsoft.Win32;

namespace CalbeLor.BILauncher
{
    /// <summary>
    /// The launcher's per-user registry settings: FileRoot, the folder under which the report
    /// connection files are kept (HKCU\Software\CalbeLor\BI Launcher, value FileRoot).
    /// </summary>
    public static class RegistrySetting
    {
        public const string KeyName = @"Software\CalbeLor\BI Launcher";

        public static string FileRoot { get; private set; }

        /// <summary>
        /// Reads the settings; a missing FileRoot becomes the user's documents folder's "Business
        /// Intelligence" folder and is written back.
        /// </summary>
        public static void Initialise()
        {
            using (RegistryKey key = Registry.CurrentUser.CreateSubKey(KeyName))
            {
                FileRoot = key.GetValue("FileRoot") as string;
                if (string.IsNullOrEmpty(FileRoot))
                {
                    FileRoot = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.Personal), "Business Intelligence");
                    key.SetValue("FileRoot", FileRoot);
                }
            }
        }
    }
}
