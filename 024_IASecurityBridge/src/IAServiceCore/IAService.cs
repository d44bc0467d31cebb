/*
 * Holds a user name and password string together with the Windows identity and impersonation
 * context attached to them, and encrypts or decrypts strings with TripleDES under a fixed key and
 * IV. RealPW runs the stored password through IASecret.Decrypt, which only succeeds on a Base64
 * string produced by Encrypt.
 */
using System;
using System.Text;

namespace IAServiceCore
{
  public class IAServiceIdentity
  {
    string _u, _pw;
    /// <summary>
    /// Typed as object; IASecurity stores a WindowsIdentity and a WindowsImpersonationContext here
    /// and casts them back when it uses them.
    /// </summary>
    object _wid;
    object _wic;
    #region properties
    public string username { get { return _u; } set { _u=value; } }
    public string pw { get{ return _pw; } set{ _pw = value; } }
	public string RealPW { get{ return IASecret.Decrypt(_pw); } }
    public object wid { get { return _wid; } set { _wid=value; } }
    public object wic { get { return _wic; } set { _wic=value; } }
    #endregion
    public IAServiceIdentity(string u, string pw)
    {
      _u = u;
      _pw = pw;
    } 
  }

  public class IASecret
  {
    /// <summary>
    /// Key, IV and cipher object are created lazily by the first Encrypt or Decrypt call and then
    /// shared by both. Since they are public, values assigned beforehand take the place of the
    /// constants' bytes.
    /// </summary>
    public static byte[] _k;
    public static byte[] _v;
    public static System.Security.Cryptography.TripleDESCryptoServiceProvider _d;
    const string _x = "KEY_PLACEHOLDER_24_BYTES";
    const string _y = "IV_PLHDR";

    public static string Encrypt(string s)
    {
      System.Text.UTF8Encoding encoding = new System.Text.UTF8Encoding();
      if (_k == null) { _k = encoding.GetBytes(_x); }
      if (_v == null) { _v = encoding.GetBytes(_y); }
      if (_d == null) { _d = new System.Security.Cryptography.TripleDESCryptoServiceProvider(); }

      System.Security.Cryptography.ICryptoTransform transform = _d.CreateEncryptor(_k, _v);
      byte[] input = encoding.GetBytes(s);

      byte[] output = transform.TransformFinalBlock(input, 0, input.GetLength(0));
      // Base64 lets the ciphertext be stored as a string and passed back to Decrypt.
      return System.Convert.ToBase64String(output);
    }

    public static string Decrypt(string s)
    {
      System.Text.UTF8Encoding encoding = new System.Text.UTF8Encoding();
      if (_k == null) { _k = encoding.GetBytes(_x); }
      if (_v == null) { _v = encoding.GetBytes(_y); }
      if (_d == null) { _d = new System.Security.Cryptography.TripleDESCryptoServiceProvider(); }
      
      System.Security.Cryptography.ICryptoTransform transform = _d.CreateDecryptor(_k, _v);
      // Input that is not Base64 throws FormatException here, before any decryption is attempted.
      byte[] input = System.Convert.FromBase64String(s);

      byte[] output = transform.TransformFinalBlock(input, 0, input.GetLength(0));
      return encoding.GetString(output);
    }
  }
}
