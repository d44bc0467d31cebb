/*
 * SOAP header type carrying one version-number string that web methods can bind to.
 */
using System.Web;
using System.Web.Services.Protocols;

public class SchemaVersionInfo : SoapHeader
{
    private string _versionNumber;
    public string VersionNumber
    {
        get { return _versionNumber; }
        set { _versionNumber = value; }
    }
}
