/*
 * Carries the caller's host name as a SOAP header. The empty-string default keeps the field
 * non-null when the header omits it.
 */
using System.Web;
using System.Web.Services;
using Sage.MMSAdmin.Util;
using Sage.MMSAdmin.AdminAPI;
using Sage.MMSAdmin.DBSchema.Others;
using Sage.MMSAdmin.DBLayer;
using Sage.MMSAdmin.ManifestSchema;
using Sage.MMSAdmin.ManifestSchema.Common;
using System.Web.Services.Protocols;
using Sage.MMSAdmin.Extensibility;

public class ClientInformation : SoapHeader
{
    public string ClientHostName = "";

    public ClientInformation()
    {
    }

}
