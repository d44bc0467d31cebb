/*
 * Returns the text of a named value under a local machine registry subkey and caches it in a
 * static table keyed by hive and key, so later calls for the same pair skip the registry and do
 * not see later changes. A missing subkey or a missing or blank value throws before anything is
 * cached, so a later call tries again.
 */
using Microsoft.Win32;
using log4net;
using System;
using System.Collections;


namespace Sage.Web.Services.Framework
{
    /// <summary>
    /// Reads values from the local machine registry and keeps them for later calls.
    /// </summary>
    public class RegistryService
    {
        /// <summary>
        /// Gets a value stored under the given key of the local machine registry.
        /// </summary>
        public static string GetRegistryValue(string hive, string key)
        {
            if (string.IsNullOrEmpty(hive))
            {
                throw new ArgumentNullException("hive");
            }

            if (string.IsNullOrEmpty(key))
            {
                throw new ArgumentNullException("key");
            }

            string return_val = string.Empty;
            // For hive A\B and key C the cache key is A\B\C.
            string key_name = hive + @"\" + key;

            RegistryKey reg_key = null;
            object reg_hive = null;

            if (!keyValuePairs.ContainsKey(key_name))
            {
                try
                {
                    reg_key = Registry.LocalMachine.OpenSubKey(hive);

                    if (reg_key == null)
                    {
                        throw new RegistryKeyNotFoundException("Tried to retrive " + hive + " from the registry but it doesnt exist.");
                    }

                    // A missing value yields the empty-string default, so it fails the blank check
                    // below just like an empty value.
                    reg_hive = reg_key.GetValue(key, string.Empty);
                }
                finally
                {

                    if (reg_key != null)
                    {
                        reg_key.Close();
                    }
                }

                // Non-string values are turned into text, so a DWORD comes back as its decimal
                // digits.
                return_val = reg_hive.ToString();

                if (return_val.Length < 1)
                {
                    throw new RegistryKeyEmptyException("Tried to retrive " + key_name + " from the registry but the value was blank.");
                }

                keyValuePairs.Add(key_name, return_val);
            }

            return keyValuePairs[key_name].ToString();
        }

        private static Hashtable keyValuePairs = new Hashtable();
    }


    public  class RegistryKeyNotFoundException : Exception
    {
        public RegistryKeyNotFoundException(string message)
            : base(message)
        {
        }

    }

    public class RegistryKeyEmptyException : Exception
    {
        public RegistryKeyEmptyException(string message)
            : base(message)
        {
        }

    }
}
