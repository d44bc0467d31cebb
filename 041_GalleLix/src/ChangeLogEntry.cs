/*
 * Holds a token with its XML node, and lets entries be sorted by token through IComparable.
 */
using System;

public class ChangeLogEntry : IComparable 
{
    public ChangeLogEntry() {
    }

    private string _strToken;
    public string Token {
        get {
            return _strToken;
        }
        set {
            _strToken = value;
        }
    }

    private System.Xml.XmlNode _oInstance;
    public System.Xml.XmlNode Instance {
        get {
            return _oInstance;
        }
        set {
            _oInstance = value;
        }
    }
    
    /// <summary>
    /// Throws if this Token is null, or if obj is null or not a ChangeLogEntry.
    /// </summary>
    public int CompareTo(object obj) {
        return this.Token.CompareTo(((ChangeLogEntry)obj).Token);
    }
}
