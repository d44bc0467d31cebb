/*
 * Holds a version string alongside a raw XmlNode of customisation data, stored and returned as is,
 * with no parsing or validation.
 */
using System;
using System.Xml.Serialization;

public class ERPCustomisations {
    
    private string versionField;
    
    private System.Xml.XmlNode customisationDataField;

    public string Version {
        get {
            return this.versionField;
        }
        set {
            this.versionField = value;
        }
    }
    
    public System.Xml.XmlNode CustomisationData {
        get {
            return this.customisationDataField;
        }
        set {
            this.customisationDataField = value;
        }
    }
}
