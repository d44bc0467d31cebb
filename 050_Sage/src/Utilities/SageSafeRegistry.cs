using System;
using System.Collections.Generic;
using Microsoft.Win32;

namespace Sage.Utilities
{
  /// <summary>
  /// This class is responsible for querying/setting Registry keys/values
  /// Please keep in mind that you need to manually close it using Close()
  /// method afterwards.
  /// In any case being negligent can result in registry getting locked and
  /// Sage data becoming innacessible.
  /// </summary>
  public class SageSafeRegistry
  {
    private RegistryKey fKey;

    /// <summary>
    /// Constructor
    /// </summary>
    /// <param name="aRootKey"></param>
    /// <param name="aSubKey"></param>
    /// <param name="aWritable"></param>
    public SageSafeRegistry(RegistryKey aRootKey, string aSubKey, bool aWritable)
    {
      if (aWritable)
      {
        // CreateSubKey opens the key, creating it if needed, with write access.
        fKey = aRootKey.CreateSubKey(aSubKey);
      }
      else
      {
        // OpenSubKey returns null for a missing key; Exists() reports this, and Get methods then
        // fall back to their defaults.
        fKey = aRootKey.OpenSubKey(aSubKey, false);
      }
    }
    /// <summary>
    /// Closes/frees registry key
    /// </summary>
    public void Close()
    {
      if (fKey != null) fKey.Close();
    }

    /// <summary>
    /// Returns value of the given key
    /// </summary>
    /// <param name="aValueName">Name of the value to be returned</param>
    /// <param name="aDefaultValue">The value which will be given if 
    /// such key doesn't exist</param>
    /// <returns>Value of the key</returns>
    public string GetStringValue(string aValueName, string aDefaultValue)
    {
      try
      {
        // A missing value, or a missing key, throws NullReferenceException, which the catch turns
        // into aDefaultValue.
        return fKey.GetValue(aValueName).ToString();
      }
      catch
      {
        return aDefaultValue;
      }
    }


    /// <summary>
    /// Sets value of the given key
    /// </summary>
    /// <param name="aValueName">Name of the value to be changed</param>
    /// <param name="aValue">Value to be set</param>
    public void SetStringValue(string aValueName, string aValue)
    {
      // Set methods throw if the key was opened read-only or does not exist.
      fKey.SetValue(aValueName, aValue, RegistryValueKind.String);
    }


    /// <summary>
    /// Sets value of the given key
    /// </summary>
    /// <param name="aValueName">Name of the value to be changed</param>
    /// <param name="aValue">Value to be set</param>
    public void SetIntValue(string aValueName, string aValue)
    {
      fKey.SetValue(aValueName, aValue, RegistryValueKind.String);
    }


    /// <summary>
    /// Returns value of the given key, the value must be convertable
    /// to int
    /// </summary>
    /// <param name="aValueName">Name of the value to be returned</param>
    /// <param name="aDefaultValue">Value to be used if such key doesn't exist</param>
    /// <returns></returns>
    public int GetIntValue(string aValueName, int aDefaultValue)
    {
      try
      {
        // StringToInt falls back to aDefaultValue if the text is not a number.
        return SageUtilities.StringToInt(fKey.GetValue(aValueName).ToString(), 
          aDefaultValue);
      }
      catch
      {
        return aDefaultValue;
      }
    }


    /// <summary>
    /// Sets value of the given key to int
    /// </summary>
    /// <param name="aValueName">Name of the value</param>
    /// <param name="aValue">Value to be set</param>
    public void SetIntValue(string aValueName, int aValue)
    {
      // Ints are stored as strings, which matches how GetIntValue reads them back.
      fKey.SetValue(aValueName, aValue.ToString(), RegistryValueKind.String);
    }

    /// <summary>
    /// Returns bool value of the given key, value mustn't be empty nor 
    /// false and false or null
    /// </summary>
    /// <param name="aValueName">Name of the key so that we obtain its value</param>
    /// <param name="aDefaultValue">Value to be returned if the key isn't set / isn't set properly</param>
    /// <returns>Boolean value of the given key, value true, false etc. allowed</returns>
    public bool GetBoolValue(string aValueName, bool aDefaultValue)
    {
      try
      {
        // Values are stored as the text produced by BoolToXML and read back with XMLToBool.
        string sValue = fKey.GetValue(aValueName).ToString();
        if (string.IsNullOrEmpty(sValue))
        {
          return aDefaultValue;
        }
        return SageUtilities.XMLToBool(sValue);

      }
      catch
      {
        return aDefaultValue;
      }
    }

    /// <summary>
    /// Sets bool value to given registry key, value must be true or false
    /// </summary>
    /// <param name="aValueName">The key name</param>
    /// <param name="aValue">The key value</param>
    public void SetBoolValue(string aValueName, bool aValue)
    {
      fKey.SetValue(aValueName, SageUtilities.BoolToXML(aValue), 
        RegistryValueKind.String);
    }

    /// <summary>
    /// Deletes subtree of the given key
    /// </summary>
    /// <param name="aRootKey">The root key where aSubKey is located</param>
    /// <param name="aSubKey">The subkey to be deleted</param>
    public static void DeleteKey(RegistryKey aRootKey, string aSubKey)
    {
      // Opening the key first makes a missing subkey a no-op, because DeleteSubKeyTree would throw
      // for it.
      RegistryKey key = aRootKey.OpenSubKey(aSubKey, false);
      if(key != null)
      {
        key.Close();
        aRootKey.DeleteSubKeyTree(aSubKey);
      }
    }

    /// <summary>
    /// Deletes key directly undreneath aRootKey, if it empty, i.e. doesn't
    /// contain any other keys/values
    /// </summary>
    /// <param name="aRootKey">The key containing aSubkey</param>
    /// <param name="aSubKey">The subkey to check if empty</param>
    public static void DeleteKeyIfEmpty(RegistryKey aRootKey, string aSubKey)
    {
      RegistryKey key = aRootKey.OpenSubKey(aSubKey);
      // The key opened here is not closed before DeleteKey runs.
      if(key != null && key.ValueCount == 0 && key.SubKeyCount == 0)
      {
        DeleteKey(aRootKey, aSubKey);
      }
    }

    /// <summary>
    /// Deletes a given value
    /// </summary>
    /// <param name="aRootKey">Key with aSubKey</param>
    /// <param name="aSubKey">A key with aValue to delete</param>
    /// <param name="aValue">A value to delete like Address (for public folder),
    /// this parameter is case sensitive (MS Outlook 2007 bug -- it saves this
    /// param properly only when it is exactly "Address", not "address")</param>
    public static void DeleteValue(RegistryKey aRootKey, string aSubKey, string aValue)
    {
      RegistryKey key = aRootKey.OpenSubKey(aSubKey, true);
      if (key != null)
      {
        // False means a missing value is ignored instead of throwing.
        key.DeleteValue(aValue, false);
      }
    }

    /// <summary>
    /// Checks if this registry key exists
    /// </summary>
    /// <returns>True if the key exists, false otherwise</returns>
    public bool Exists()
    {
      return (fKey != null);
    }

    /// <summary>
    /// Returns names of the subkeys
    /// </summary>
    /// <returns>list of (strings) sub keys of this key</returns>
    public List<string> GetSubKeyNames()
    {
      List<string> names = new List<string>();
      if(fKey != null)
      {
        names.AddRange(fKey.GetSubKeyNames());
      }
      return names;
    }
  }
}
