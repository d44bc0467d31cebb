/*
 * Wraps a single XML node as a result object; RealTimeData reads and assigns the private field
 * directly, with no validation.
 */
using System.Diagnostics.CodeAnalysis;
using System.Web.Services;
using System.Web.Services.Protocols;
using System.Xml.Serialization;
using Sage.Web.Services.Framework;

public class ViewRealTimeDataResult
{
    /// <summary>
    /// Holds the node reference as set, so it stays null until assigned.
    /// </summary>
    private System.Xml.XmlNode realTimeDataField;
    public System.Xml.XmlNode RealTimeData
    {
        get
        {
            return this.realTimeDataField;
        }
        set
        {
            this.realTimeDataField = value;
        }
    }
}
