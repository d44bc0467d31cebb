using System;
using System.IO;
using System.Linq;
using System.Xml;
using log4net.Appender;
using log4net.Config;
using Microsoft.Win32;
using Sage.Web.Services.Framework;
using Xunit;

namespace Sage.Web.Services.Framework.Tests
{
    public class FrameworkTests
    {
        [Fact]
        public void ConfigurationComesFromAppSettingsThenTheRegistry()
        {
            Assert.Equal(250, ConfigurationService.GetInt("PaginationMaxRecordsToReturn"));

            string valueName = "FrameworkTest" + Guid.NewGuid().ToString("N");
            using (RegistryKey key = Registry.LocalMachine.CreateSubKey(@"SOFTWARE\Sage\SageWebServices"))
            {
                key.SetValue(valueName, "true");
            }
            try
            {
                Assert.True(ConfigurationService.GetBoolean(valueName));
                Assert.Throws<ApplicationException>(() => ConfigurationService.GetString(valueName + "Missing"));
            }
            finally
            {
                using (RegistryKey key = Registry.LocalMachine.OpenSubKey(@"SOFTWARE\Sage\SageWebServices", true))
                {
                    key.DeleteValue(valueName);
                }
            }
        }

        [Fact]
        public void OplockTokensConvertBothWaysAndCompare()
        {
            byte[] oplock = { 0, 0, 0, 0, 0, 1, 2, 255 };

            string token = ConversionHelper.ByteArrayToString(oplock);

            Assert.Equal("000,000,000,000,000,001,002,255", token);
            Assert.Equal(oplock, ConversionHelper.StringToByteArray(token));
            Assert.True(ConversionHelper.oplockGreaterThan(new byte[] { 0, 0, 0, 0, 0, 1, 3, 0 }, oplock));
            Assert.False(ConversionHelper.oplockGreaterThan(oplock, oplock));
        }

        [Fact]
        public void EntityExtensionsAreReadFromTheExtensionFolderAndMerged()
        {
            string folder = "/tmp/SageWebServicesFrameworkTests/SynchronisationExtensions";
            Directory.CreateDirectory(folder);
            File.WriteAllText(Path.Combine(folder, "a.xml"),
                "<EntityExtension EntityName=\"Customer\"><fields FieldName=\"Region\" Type=\"string\" Size=\"20\" /></EntityExtension>");
            File.WriteAllText(Path.Combine(folder, "b.xml"),
                "<EntityExtension EntityName=\"customer\"><fields FieldName=\"Region\" Type=\"string\" /><fields FieldName=\"Rating\" Type=\"int\" /></EntityExtension>");
            try
            {
                EntityExtensionsCoordinator.Extensions.DropEntityExtensions();

                EntityExtension customer = EntityExtensionsCoordinator.Extensions.GetExtensionsForEntity("CUSTOMER");

                Assert.Equal(new[] { "Region", "Rating" }, customer.Fields.Select(f => f.FieldName).ToArray());
                Assert.Null(EntityExtensionsCoordinator.Extensions.GetExtensionsForEntity("Supplier"));
            }
            finally
            {
                Directory.Delete(folder, true);
                EntityExtensionsCoordinator.Extensions.DropEntityExtensions();
            }
        }

        [Fact]
        public void MergeDocumentsAppendsTheCustomisationUnderTheTargetRoot()
        {
            XmlDocument target = new XmlDocument();
            target.LoadXml("<getcustomisationsresponse><screen Name=\"A\" /></getcustomisationsresponse>");
            XmlDocument customisation = new XmlDocument();
            customisation.LoadXml("<extra><!-- note --><screen Name=\"B\" /></extra>");

            XMLHelper.MergeDocuments(target, customisation.DocumentElement, "/getcustomisationsresponse");

            Assert.Equal("<getcustomisationsresponse><screen Name=\"A\" /><screen Name=\"B\" /></getcustomisationsresponse>", target.OuterXml);
        }
    
        [Fact]
        public void LoggerWritesToTheApplicationLog()
        {
            MemoryAppender appender = new MemoryAppender();
            BasicConfigurator.Configure(log4net.LogManager.GetRepository(typeof(Logger).Assembly), appender);

            Logger.Error("card store unreachable", new InvalidOperationException("down"));

            log4net.Core.LoggingEvent logged = appender.GetEvents().Last();
            Assert.Equal("ApplicationLog", logged.LoggerName);
            Assert.Equal(log4net.Core.Level.Error, logged.Level);
            Assert.Equal("down", logged.ExceptionObject.Message);
        }
    }
}
