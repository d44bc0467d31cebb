/*
 * Holds the key returned when a session opens, serialized by XmlSerializer as a SessionKey
 * element.
 */
using System.Xml;
using Sage.ObjectStore;
using System.Xml.Serialization;
/// <summary>
/// Result of opening a session
/// </summary>
public class SessionOpenResult
{   
    private string sessionKeyField;

    /// <remarks/>
    [System.Xml.Serialization.XmlElement("SessionKey")]
    public string SessionKey
    {
        get
        {
            return this.sessionKeyField;
        }
        set
        {
            this.sessionKeyField = value;
        }
    }
}
