// Stand-in for the admin framework's SQL extension scripts (Sage.MMSAdmin.DBEngine.SQL.Extensions):
// the Extensions.xml model written by the add-on installer, its reader, and the strategy that runs
// each extension's scripts whose version is above the one recorded in the database.
using System;
using System.IO;
using System.Xml.Serialization;

namespace Sage.MMSAdmin.DBEngine.SQL.Extensions
{
    public class SQLScript
    {
        [XmlAttribute]
        public string FileName { get; set; }
    }

    public class Extension
    {
        [XmlAttribute]
        public string Name { get; set; }

        [XmlAttribute]
        public int ExtensionVersion { get; set; }

        [XmlArrayItem("SQLScript")]
        public SQLScript[] SQLScripts { get; set; }
    }

    [XmlRoot("Extensions")]
    public class Extensions
    {
        [XmlElement("Extension")]
        public Extension[] ExtensionsList { get; set; }
    }

    public interface IExtensionRecord
    {
        string Name { get; }
        int VersionNumber { get; }
    }

    public class ExtensionRecord : IExtensionRecord
    {
        public ExtensionRecord(string name, int versionNumber)
        {
            Name = name;
            VersionNumber = versionNumber;
        }

        public string Name { get; private set; }
        public int VersionNumber { get; private set; }
    }

    public interface IExtensionScriptRunner
    {
        void RunScript(string scriptName);
        void UpdateExtensionVersion(IExtensionRecord record);
        IExtensionRecord GetExtensionRecord(string name);
        void BeginTransaction();
        void CommitTransaction();
        void RollbackTransaction();
    }

    public class ExtensionsScriptException : Exception
    {
        public ExtensionsScriptException(string message) : base(message) { }
        public ExtensionsScriptException(string message, Exception inner) : base(message, inner) { }
    }

    public static class ExtensionReader
    {
        public static Extensions Read(TextReader reader)
        {
            return (Extensions)new XmlSerializer(typeof(Extensions)).Deserialize(reader);
        }
    }

    public interface IExtensionStrategy
    {
        void Execute(Extensions extensions, IExtensionScriptRunner runner);
    }

    /// <summary>Per extension name, in one transaction: runs the scripts of every version above the
    /// recorded one, in version order, and records each version reached.</summary>
    public class ExtensionStrategy : IExtensionStrategy
    {
        public static IExtensionStrategy CreateNew() { return new ExtensionStrategy(); }

        public void Execute(Extensions extensions, IExtensionScriptRunner runner)
        {
            if (extensions == null || extensions.ExtensionsList == null)
                return;
            var ordered = new System.Collections.Generic.List<Extension>(extensions.ExtensionsList);
            ordered.Sort((a, b) => a.Name == b.Name ? a.ExtensionVersion.CompareTo(b.ExtensionVersion) : string.CompareOrdinal(a.Name, b.Name));
            foreach (Extension ext in ordered)
            {
                runner.BeginTransaction();
                try
                {
                    IExtensionRecord current = runner.GetExtensionRecord(ext.Name);
                    if (current == null || ext.ExtensionVersion > current.VersionNumber)
                    {
                        if (ext.SQLScripts != null)
                            foreach (SQLScript script in ext.SQLScripts)
                                runner.RunScript(script.FileName);
                        runner.UpdateExtensionVersion(new ExtensionRecord(ext.Name, ext.ExtensionVersion));
                    }
                    runner.CommitTransaction();
                }
                catch
                {
                    runner.RollbackTransaction();
                    throw;
                }
            }
        }
    }
}
