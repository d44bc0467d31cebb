using System.Xml;

/// <summary>
/// Configuration returned to the CRM. The schemas are held as raw XML nodes so they can be
/// serialised over SOAP.
/// </summary>
public class Configuration
{
    private string schemaVersionField;
    private string productNameField;
    private string contractVersionField;
    private System.Xml.XmlNode syncField;
    private System.Xml.XmlNode RTDField;

    // The schema version defines what data can be sent to/from Cyralia and how
    // it should be structured.
    public string SchemaVersion {
        get {
            return schemaVersionField;
        }
        set {
            schemaVersionField = value;
        }
    }
    
    public string ProductName {
        get {
            return productNameField;
        }
        set {
            productNameField = value;
        }
    }
    
    public string ContractVersion {
        get {
            return contractVersionField;
        }
        set {
            contractVersionField = value;
        }
    }

    /// <summary>
    /// The schema that corresponds to Sync transactions.  This
    /// needs to surfaced as XmlNode, since XmlSchema is not permitted
    /// in web service calls - the format will need to be XML Schema 2001
    /// </summary>
    public XmlNode SyncSchema
    {
        get
        {
            return this.syncField;
        }
        set
        {
            this.syncField = value;
        }
    }

    /// <summary>
    /// The schema that corresponds to transactions flowing from the 
    /// outside world.
    /// </summary>
    public XmlNode RTDSchema
    {
        get
        {
            return this.RTDField;
        }
        set
        {
            this.RTDField = value;
        }
    }
}
