// Stand-in for the admin framework's utility library (Sage.MMSAdmin.Util): logging, product version,
// file and XML-serialization helpers, called members only.
using System;
using System.Diagnostics;
using System.IO;
using System.Reflection;
using System.Text;
using System.Xml.Serialization;

namespace Sage.MMSAdmin.Util
{
    /// <summary>Writes to the trace listeners (stderr of the host under Mono).</summary>
    public static class Logging
    {
        public static void Error(string message) { Trace.TraceError(message); }

        public static void UnhandledException(Exception ex) { Trace.TraceError(ex == null ? "(null)" : ex.ToString()); }
    }

    public static class ProductVersion
    {
        /// <summary>File version of the assembly that calls this method.</summary>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)]
        public static Version CallerFileVersion()
        {
            Assembly caller = Assembly.GetCallingAssembly();
            var attr = (AssemblyFileVersionAttribute)Attribute.GetCustomAttribute(caller, typeof(AssemblyFileVersionAttribute));
            return attr != null ? new Version(attr.Version) : caller.GetName().Version;
        }

        /// <summary>Version of the admin framework itself, as "major.minor.build".</summary>
        public static string ProductVersionLine100Compatible(bool withRevision)
        {
            Version v = typeof(ProductVersion).Assembly.GetName().Version;
            return withRevision ? v.ToString(4) : v.ToString(3);
        }

        /// <summary>Normalizes a "major.minor.build[.revision]" string; null or empty stays as it is.</summary>
        public static string CreateProductVersionStringLine100Compatible(string version)
        {
            if (string.IsNullOrEmpty(version))
                return version;
            Version v;
            if (!Version.TryParse(version.Trim(), out v))
                return version;
            return v.Build < 0 ? new Version(v.Major, v.Minor, 0).ToString(3) : v.ToString(3);
        }
    }

    public static class FileHelper
    {
        /// <summary>A plain file name: no folder part, no wildcard, nothing invalid.</summary>
        public static bool IsValidFilename(string filename)
        {
            if (string.IsNullOrEmpty(filename) || filename.IndexOfAny(Path.GetInvalidFileNameChars()) >= 0)
                return false;
            return filename.IndexOfAny(new[] { '\\', '/', ':', '*', '?' }) < 0 && filename != "." && filename != "..";
        }

        public static byte[] ReadFile(string path)
        {
            return File.ReadAllBytes(path.Replace('\\', Path.DirectorySeparatorChar));
        }
    }

    public static class SerializationHelper
    {
        public static string Serialize<T>(T value)
        {
            var serializer = new XmlSerializer(typeof(T));
            using (var writer = new StringWriter())
            {
                serializer.Serialize(writer, value);
                return writer.ToString();
            }
        }

        public static T Deserialize<T>(string xml)
        {
            var serializer = new XmlSerializer(typeof(T));
            using (var reader = new StringReader(xml))
                return (T)serializer.Deserialize(reader);
        }

        public static string ReadFromFile(string fileName)
        {
            return File.ReadAllText(fileName.Replace('\\', Path.DirectorySeparatorChar), Encoding.UTF8);
        }

        public static void SaveToFile(string fileName, string content)
        {
            File.WriteAllText(fileName.Replace('\\', Path.DirectorySeparatorChar), content, Encoding.UTF8);
        }
    }

    /// <summary>Code steps of the config-database update; no code step is registered in this stand-in.</summary>
    public static class CodeDBUpdateHelper
    {
        public static void ExecuteUpdate(string updateName)
        {
            Trace.TraceInformation("No code update registered for " + updateName);
        }
    }
}

namespace Sage.MMSAdmin.Util
{
    public static class PathPermissionPolicy
    {
        /// <summary>True when a file can be created (and removed) in the folder.</summary>
        public static bool CanWriteToPath(string path)
        {
            try
            {
                string probe = Path.Combine(path, "." + Guid.NewGuid().ToString("N") + ".tmp");
                File.WriteAllBytes(probe, new byte[0]);
                File.Delete(probe);
                return true;
            }
            catch (Exception)
            {
                return false;
            }
        }
    }
}
