using System;
using System.Collections.Generic;
using System.IO;
using Microsoft.Win32;
using Xunit;

namespace ValmeVex.Utility.Tests
{
    public class UtilityTests
    {
        [Fact]
        public void MessageFileGivesTheUserTextForTypeAndKey()
        {
            string file = Path.GetTempFileName();
            File.WriteAllText(file, "5|Save the report?|Store the report?\n2|Server|Host\n");
            try
            {
                TerminologyManager.LoadMessageFile(file);
                Assert.Equal("Store the report?", TerminologyManager._MSG_(TerminologyManager.TextType.Message, "Save the report?"));
                Assert.Equal("Host", TerminologyManager._MSG_(TerminologyManager.TextType.LABEL, "Server"));
                // The same text under another type, or an unknown text, comes back unchanged.
                Assert.Equal("Server", TerminologyManager._MSG_(TerminologyManager.TextType.BUTTON, "Server"));
                Assert.Equal("Cube", TerminologyManager._MSG_(TerminologyManager.TextType.LABEL, "Cube"));

                // The shipped file holds the texts the code asks for, the backslash one included.
                TerminologyManager.LoadMessageFile(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Messages.csv"));
                Assert.Equal("Sets \\ Calcs", TerminologyManager._MSG_(TerminologyManager.TextType.Window, "Sets \\ Calcs"));
            }
            finally
            {
                TerminologyManager.LoadMessageFile(null);
                File.Delete(file);
            }
        }

        [Fact]
        public void MessageFileTextsKeepTheirPlusSignsAndAccents()
        {
            string file = Path.GetTempFileName();
            File.WriteAllText(file, "5|Press Ctrl+S to save|Press Ctrl+S to store\n2|Size|Größe\n");
            try
            {
                TerminologyManager.LoadMessageFile(file);
                Assert.Equal("Press Ctrl+S to store", TerminologyManager._MSG_(TerminologyManager.TextType.Message, "Press Ctrl+S to save"));
                Assert.Equal("Größe", TerminologyManager._MSG_(TerminologyManager.TextType.LABEL, "Size"));
            }
            finally
            {
                TerminologyManager.LoadMessageFile(null);
                File.Delete(file);
            }
        }

        [Fact]
        public void LibrariesBesideTheHelperAreLoadedByName()
        {
            Assert.Equal("Contoso Ltd", AssemblyManager.GetFieldValue("IABranding", "IABranding", "company"));
            Assert.Equal("IABranding", AssemblyManager.GetAssembly("IABranding").GetName().Name);
            // A static class cannot be created.
            Assert.Null(AssemblyManager.CreateInstance("IABranding", "IABranding"));

            object list = ReflectionHelper.CreateObject(typeof(List<string>), new[] { typeof(int) }, new object[] { 4 });
            Assert.Equal(4, ReflectionHelper.GetProperty(list, "Capacity"));
        }

        [Fact]
        public void RegistryValuesAreWrittenReadAndDeleted()
        {
            const string key = @"Software\BridaTix\Tests";
            object value = "127.0.0.1";
            Assert.Equal(0, WinRegistryHelper.fWriteValue("hkcu", key, "Server", ref value));

            object read = null;
            Assert.Equal(0, WinRegistryHelper.fReadValue("HKCU", key, "Server", "none", ref read));
            Assert.Equal("127.0.0.1", read);

            WinRegistryHelper.fDeleteValue("HKCU", key, "Server");
            Assert.Equal(1, WinRegistryHelper.fReadValue("HKCU", key, "Server", "none", ref read));
            Assert.Equal("none", read);

            WinRegistryHelper.fDeleteKeyValues("HKCU", @"Software\BridaTix", "Tests");
            Assert.Null(Registry.CurrentUser.OpenSubKey(key));
        }

        [Fact]
        public void ExcelExtensionsFollowTheExcelVersion()
        {
            string dir = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString())).FullName;
            try
            {
                File.WriteAllText(Path.Combine(dir, "a.xls"), "");
                File.WriteAllText(Path.Combine(dir, "b.xlsm"), "");
                File.WriteAllText(Path.Combine(dir, "c.txt"), "");
                Assert.Equal(2, ExcelFileHelper.GetExcelFiles(dir).Length);
                Assert.True(ExcelFileHelper.isExcelFile("Book.XLSX"));
                Assert.False(ExcelFileHelper.isExcelFile("c.txt"));

                ExcelFileHelper.currentexcelversion = 12;
                Assert.Equal(".xlsm", ExcelFileHelper.GetFileExtension(true));
                Assert.False(ExcelFileHelper.isValidExtenionForCurrentExcel("a.xls", false));
                ExcelFileHelper.currentexcelversion = 10;
                Assert.Equal(".xls", ExcelFileHelper.GetFileExtension(true));
            }
            finally
            {
                Directory.Delete(dir, true);
            }
        }

        [Fact]
        public void ManagedObjectsAreNotReleasedAsComObjects()
        {
            InteropServicesHelper.ReleaseComObject(new object());
            InteropServicesHelper.ReleaseComObject(null);
        }

        [Fact]
        public void ToolbarImagesBecomePicturesAndBack()
        {
            using (System.Drawing.Bitmap image = new System.Drawing.Bitmap(16, 16))
            {
                stdole.IPictureDisp picture = ImageAxHost.ImageToPictureDisp(image);
                Assert.Equal(16 * 2540 / 96, picture.Width);
                Assert.Same(image, ImageAxHost.PictureDispToImage(picture));
            }
        }
    }
}
