// Stand-in for the BI licence library (ValmeVex.License.dll): the licence check, which always
// refuses. No key, setting or date makes it pass.
using System;

namespace ValmeVex.License
{
    public static class License
    {
        /// <summary>Throws when the product is not licensed on this machine; here it never is.</summary>
        public static void CheckLicense()
        {
            throw new LicenseException("No valid licence for the BI products was found on this machine.");
        }
    }

    public class LicenseException : Exception
    {
        public LicenseException(string message) : base(message) { }
    }
}
