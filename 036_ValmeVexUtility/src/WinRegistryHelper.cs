/*
 * Deletes, reads and writes Windows registry keys and values under the current-user, local-machine
 * or classes-root hive. Each method upper-cases the hive name and accepts only "HKCU", "HKLM" or
 * "HKCR"; any other name leaves no key open, so deletes do nothing and read and write return 1.
 * Errors raised after the key is opened are swallowed, and an opened key is closed before
 * returning. Read and write report 0 for success and 1 for failure instead of throwing.
 */
using System;
using Microsoft.Win32;

namespace ValmeVex.Utility
{
 /// <summary>
 /// This class allows getting, setting, and deleting Windows registry values...
 /// </summary>
    public static class WinRegistryHelper
    {
        static WinRegistryHelper()
        {
        }

        public static void fDeleteKeyValues(string topKey, string key, string subkey)
    {
      RegistryKey rkregtopkey = null;
      // Example: "hkcu" becomes "HKCU"; ToUpper uses the current culture.
      topKey = topKey.ToUpper();
      switch (topKey)
      {
        case "HKCU":
          // Opened writable because deleting a subkey needs write access to its parent.
          rkregtopkey = Registry.CurrentUser.OpenSubKey(key, true);
          break;
        case "HKLM":
          rkregtopkey = Registry.LocalMachine.OpenSubKey(key, true);
          break;
        case "HKCR":
          rkregtopkey = Registry.ClassesRoot.OpenSubKey(key, true);
          break;
      }
      try
      {
        if (rkregtopkey != null)
          rkregtopkey.DeleteSubKeyTree(subkey);
      }
      catch (Exception)
      {
      }
      if (rkregtopkey != null)
        rkregtopkey.Close();
    }

    public static void fDeleteValue(string topKey, string key, string keyValue)
    {
      RegistryKey rkregtopkey = null;
      topKey = topKey.ToUpper();
      switch (topKey)
      {
        case "HKCU":
          rkregtopkey = Registry.CurrentUser.OpenSubKey(key, true);
          break;
        case "HKLM":
          rkregtopkey = Registry.LocalMachine.OpenSubKey(key, true);
          break;
        case "HKCR":
          rkregtopkey = Registry.ClassesRoot.OpenSubKey(key, true);
          break;
      }
      try
      {
        if (rkregtopkey != null)
        {
          // Throws when the value is absent, and the catch turns that into a silent no-op.
          rkregtopkey.DeleteValue(keyValue);
        }
      }
      catch (Exception)
      {
      }
      finally
      {
        if (rkregtopkey != null)
          rkregtopkey.Close();
      }
    }

    /// <summary>
    /// Get the value of a registry key
    /// </summary>
    /// <param name="returnValue"> The parameter used to store the return values</param>
    /// <returns> 
    /// 0 = SUCCESS
    /// 1 = FAILURE
    /// </returns>
    public static int fReadValue(string topKey, string key, string keyValue, object defaultValue, ref object returnValue)
    {
      RegistryKey rkregtopkey = null;
      topKey = topKey.ToUpper();
      switch (topKey)
      {
        case "HKCU":
          rkregtopkey = Registry.CurrentUser.OpenSubKey(key);
          break;
        case "HKLM":
          rkregtopkey = Registry.LocalMachine.OpenSubKey(key);
          break;
        case "HKCR":
          rkregtopkey = Registry.ClassesRoot.OpenSubKey(key);
          break;
      }
      try
      {
        if (rkregtopkey != null)
        {
          string[] valueNames = rkregtopkey.GetValueNames();
          bool found = false;
          // Scans the value names case-insensitively, as the registry itself matches them, so a
          // missing value can be told apart from one whose data equals defaultValue. Example:
          // keyValue "path" matches a stored "Path".
          for (var i = valueNames.GetUpperBound(0); i >= 0; i--)
          {
            if (valueNames[i].ToUpper() == keyValue.ToUpper())
              found = true;
          }
          if (found)
          {
            // GetValue's default only matters if the value disappears between the scan and this
            // read.
            returnValue = rkregtopkey.GetValue(keyValue, defaultValue);
            return 0;
          }
          else
          {
            returnValue = defaultValue;
            return 1;
          }
        }
        else
        {
          returnValue = defaultValue;
          return 1;
        }
      }
      catch (Exception)
      {
        // On this path returnValue is left as the caller passed it.
        return 1;
      }
      finally
      {
        if (rkregtopkey != null)
          rkregtopkey.Close();
      }
    }

    /// <summary>
    /// Create new registry key and also set the key's value
    /// </summary>
    /// <returns>
    /// 0 = SUCCESS
    /// 1 = FAILURE
    /// </returns>
    public static int fWriteValue(string topKey, string key, string keyValue, ref object newValue)
    {
      RegistryKey rkregtopkey = null;
      topKey = topKey.ToUpper();
      switch (topKey)
      {
        case "HKCU":
          rkregtopkey = Registry.CurrentUser.OpenSubKey(key, true);
          // A missing key is created, along with any missing parent keys.
          if (rkregtopkey == null)
          {
            // CreateSubKey's returned handle is closed and the key is reopened writable.
            using (Registry.CurrentUser.CreateSubKey(key)) { }
            rkregtopkey = Registry.CurrentUser.OpenSubKey(key, true);
          }
          break;
        case "HKLM":
          rkregtopkey = Registry.LocalMachine.OpenSubKey(key, true);
          if (rkregtopkey == null)
          {
            using (Registry.LocalMachine.CreateSubKey(key)) { }
            rkregtopkey = Registry.LocalMachine.OpenSubKey(key, true);
          }
          break;
        case "HKCR":
          rkregtopkey = Registry.ClassesRoot.OpenSubKey(key, true);
          if (rkregtopkey == null)
          {
            using (Registry.ClassesRoot.CreateSubKey(key)) { }
            rkregtopkey = Registry.ClassesRoot.OpenSubKey(key, true);
          }
          break;
      }

      try
      {
        if (rkregtopkey != null)
        {
          // SetValue chooses the registry kind from the runtime type of newValue, for example a
          // string becomes REG_SZ and an int REG_DWORD; newValue itself is never reassigned.
          rkregtopkey.SetValue(keyValue, newValue);
          return 0;
        }
        else
        {
          return 1;
        }
      }
      catch (Exception)
      {
        return 1;
      }
      finally
      {
        if (rkregtopkey != null)
          rkregtopkey.Close();
      }
    }
    }
}
