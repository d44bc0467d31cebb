using System;
using System.Globalization;
using System.IO;
using System.Security;
using System.Text;
using System.Xml;
using Sage.ExceptionHandling;

namespace Sage.Utilities
{
    /// <summary>Text, path, date and XML helpers shared by the add-in.</summary>
    public static class SageUtilities
    {
        private const string cXmlDateFormat = "yyyy-MM-ddTHH:mm:ss";

        public static string Null2String(string aValue) { return aValue ?? ""; }

        public static string Cut(string aValue, int aLength)
        {
            aValue = Null2String(aValue);
            return aValue.Length > aLength ? aValue.Substring(0, aLength) : aValue;
        }

        public static bool StringToBool(string aValue)
        {
            string lValue = Null2String(aValue).Trim().ToUpperInvariant();
            return lValue == "Y" || lValue == "YES" || lValue == "TRUE" || lValue == "1" || lValue == "T";
        }

        public static int StringToInt(string aValue, int aDefault)
        {
            int lResult;
            return int.TryParse(Null2String(aValue).Trim(), out lResult) ? lResult : aDefault;
        }

        public static string BoolToXML(bool aValue) { return aValue ? "true" : "false"; }

        public static bool XMLToBool(string aValue) { return StringToBool(aValue); }

        public static string DateToXML(DateTime aValue) { return aValue.ToString(cXmlDateFormat, CultureInfo.InvariantCulture); }

        /// <summary>Adds the delta, stopping at DateTime.MinValue/MaxValue instead of overflowing.</summary>
        public static DateTime AddSafeDateTimeDelta(DateTime aValue, TimeSpan aDelta)
        {
            if (aDelta.Ticks < 0 && aValue.Ticks < -aDelta.Ticks) return DateTime.MinValue;
            if (aDelta.Ticks > 0 && DateTime.MaxValue.Ticks - aValue.Ticks < aDelta.Ticks) return DateTime.MaxValue;
            return aValue.Add(aDelta);
        }

        public static string ArrayToSeparatedString(string[] aValues, string aSeparator) { return string.Join(aSeparator, aValues); }

        /// <summary>The UTF-8 bytes of the text as upper-case hex pairs ("" for null).</summary>
        public static string StringToUTF8Hex(string aValue)
        {
            StringBuilder lResult = new StringBuilder();
            foreach (byte lByte in Encoding.UTF8.GetBytes(Null2String(aValue))) lResult.Append(lByte.ToString("X2"));
            return lResult.ToString();
        }

        public static string RemoveTrailingPathDelimiter(string aPath)
        {
            aPath = Null2String(aPath);
            while (aPath.Length > 1 && (aPath.EndsWith("\\") || aPath.EndsWith("/"))) aPath = aPath.Substring(0, aPath.Length - 1);
            return aPath;
        }

        /// <summary>Joins two path parts; either separator in them is read as this system's one.</summary>
        public static string DirCat(string aPath, string aName)
        {
            char lSep = Path.DirectorySeparatorChar;
            return Path.Combine(Null2String(aPath).Replace('\\', lSep).Replace('/', lSep), Null2String(aName).Replace('\\', lSep).Replace('/', lSep));
        }

        /// <summary>Keeps a copy of the file as file.bak before it is written again.</summary>
        public static void BackupFile(string aFileName)
        {
            if (File.Exists(aFileName)) File.Copy(aFileName, aFileName + ".bak", true);
        }

        public static void AppendToFileLN(string aFileName, string aText)
        {
            File.AppendAllText(aFileName, aText + Environment.NewLine);
        }

        /// <summary>http[s]://server[:port]/install ; port 0 leaves the scheme's default.</summary>
        public static StringBuilder CompileFullWebAddress(bool aHTTPS, string aServerName, int aPort, string aInstallName)
        {
            StringBuilder lResult = new StringBuilder(aHTTPS ? "https://" : "http://");
            lResult.Append(RemoveTrailingPathDelimiter(Null2String(aServerName)));
            if (aPort > 0) lResult.Append(":" + aPort);
            if (Null2String(aInstallName) != "") lResult.Append("/" + aInstallName.Trim('/'));
            return lResult;
        }

        /// <summary>Appends name=value (value escaped) to an address, after "?" or "&amp;" as needed.</summary>
        public static void AddParamToUrl(StringBuilder aUrl, string aName, string aValue)
        {
            string lUrl = aUrl.ToString();
            if (lUrl.IndexOf('?') < 0) aUrl.Append('?');
            else if (!lUrl.EndsWith("?") && !lUrl.EndsWith("&")) aUrl.Append('&');
            aUrl.Append(Uri.EscapeDataString(aName)).Append('=').Append(Uri.EscapeDataString(Null2String(aValue)));
        }

        public static string WrapXmlValue(string aName, string aValue) { return "<" + aName + ">" + SecurityElement.Escape(Null2String(aValue)) + "</" + aName + ">"; }
        public static string WrapXmlValue(string aName, int aValue) { return WrapXmlValue(aName, aValue.ToString(CultureInfo.InvariantCulture)); }
        public static string WrapXmlValue(string aName, uint aValue) { return WrapXmlValue(aName, aValue.ToString(CultureInfo.InvariantCulture)); }
        public static string WrapXmlValue(string aName, bool aValue) { return WrapXmlValue(aName, BoolToXML(aValue)); }
        public static string WrapXmlValue(string aName, DateTime aValue) { return WrapXmlValue(aName, DateToXML(aValue)); }

        /// <summary>The text of the child element aName; a missing element throws MJ1227.</summary>
        public static string GetSafeXMLNodeValueAsString(XmlNode aNode, string aName)
        {
            XmlNode lChild = aNode == null ? null : aNode.SelectSingleNode(aName);
            if (lChild == null)
                throw new SageAdvException("XML node '" + aName + "' not found", "MJ1227", SageExceptionImportanceLevel.ilMajorError, false);
            return lChild.InnerText;
        }

        private static T Convert<T>(XmlNode aNode, string aName, Func<string, T> aConvert)
        {
            return aConvert(GetSafeXMLNodeValueAsString(aNode, aName).Trim());
        }

        public static int GetSafeXMLNodeValueAsInt(XmlNode aNode, string aName) { return Convert(aNode, aName, v => v == "" ? 0 : int.Parse(v, CultureInfo.InvariantCulture)); }
        public static uint GetSafeXMLNodeValueAsUInt(XmlNode aNode, string aName) { return Convert(aNode, aName, v => v == "" ? 0 : uint.Parse(v, CultureInfo.InvariantCulture)); }
        public static bool GetSafeXMLNodeValueAsBoolean(XmlNode aNode, string aName) { return Convert(aNode, aName, XMLToBool); }
        public static DateTime GetSafeXMLNodeValueAsDateTime(XmlNode aNode, string aName)
        {
            return Convert(aNode, aName, v => v == "" ? DateTime.MinValue : DateTime.ParseExact(v, cXmlDateFormat, CultureInfo.InvariantCulture));
        }
    }
}
