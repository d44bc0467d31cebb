/*
 * ASMX web service class that exposes a single web method, HelloWorld, which returns a fixed
 * string. It holds no state and calls none of the converters.
 */
using System.Web;
using System.Web.Services;
using System.Web.Services.Protocols;
using Sage.Web.Services.Framework;
using Sage.Web.Services.Framework.Data;
using Sage.Web.Services.BusinessLogic;
using Sage.Web.Services.DataObjects;

/// <summary>
/// Sets the XML namespace used in this service's SOAP messages and WSDL.
/// </summary>
[WebService(Namespace = "http://www.erp-vendor.example/")]
[WebServiceBinding(ConformsTo = WsiProfiles.BasicProfile1_1)]

public class SageSLX : System.Web.Services.WebService
{
    public SageSLX()
    {
    }

    /// <summary>
    /// Hello World
    /// </summary>
    [WebMethod]
    public string HelloWorld()
    {
        // Returns the same constant text on every call, without reading any input.
        return "Hello World";
    }

}
