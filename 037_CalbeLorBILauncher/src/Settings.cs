using System;
using System.Collections.Generic;
using System.IO;

namespace CalbeLor.BILauncher.Settings
{
    /// <summary>The contents a new connection file starts with.</summary>
    public static class DefaultSettings
    {
        /// <summary>The default connection file, one key=value line each; {0} is the cube's name.</summary>
        public static string ConnectionSettings
        {
            get { return "Provider=MSOLAP" + Environment.NewLine + "Source=" + Environment.NewLine + "Catalog=" + Environment.NewLine + "CUBE={0}" + Environment.NewLine; }
        }
    }

    /// <summary>
    /// A settings file of key=value lines. Keys keep the order in which they were first read or
    /// set; keys compare ignoring case.
    /// </summary>
    public class BasicSettingsFile
    {
        private readonly List<string> keys = new List<string>();
        private readonly Dictionary<string, string> values = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);

        /// <summary>Reads the file, or the given contents when there is no file yet.</summary>
        public void LoadOrCreate(string fileName, string content)
        {
            keys.Clear();
            values.Clear();
            string text = File.Exists(fileName) ? File.ReadAllText(fileName) : content;
            foreach (string line in text.Split(new[] { '\r', '\n' }, StringSplitOptions.RemoveEmptyEntries))
            {
                int equals = line.IndexOf('=');
                if (equals > 0)
                    this[line.Substring(0, equals).Trim()] = line.Substring(equals + 1).Trim();
            }
        }

        public string this[string key]
        {
            get
            {
                string value;
                return values.TryGetValue(key, out value) ? value : null;
            }
            set
            {
                if (!values.ContainsKey(key))
                    keys.Add(key);
                values[key] = value;
            }
        }

        public void Save(string fileName)
        {
            using (StreamWriter writer = new StreamWriter(fileName, false))
            {
                foreach (string key in keys)
                    writer.WriteLine(key + "=" + values[key]);
            }
        }
    }
}
