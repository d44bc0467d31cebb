/*
 * Declares the SOAP contract for fetching add-on files and looking up a user's add-ons. Both
 * operations send a ResultInfoHeader back in the response, and neither reads an inbound header.
 */
using System.Collections.Generic;
using System.Web;
using System.Web.Services;
using Sage.MMSAdmin.DBLayer;
using System.Web.Services.Protocols;
using Sage.MMSAdmin.DBSchema.Others;
using Sage.MMSAdmin.DBLayer.AOM;


[WebService(Namespace = "http://vendor.example/Suite/AOM")]
[WebServiceBinding(ConformsTo = WsiProfiles.BasicProfile1_1)]
internal interface ICyraliaAOMService
{
    [SoapHeader("ResultInfoHeader", Direction = SoapHeaderDirection.Out)]
    [WebMethod]
    byte[] FileGet(string username, string fileName, string addOnGuid);

    /// <summary>
    /// The out list reaches SOAP clients as an extra response element beside the returned list.
    /// </summary>
    [SoapHeader("ResultInfoHeader", Direction = SoapHeaderDirection.Out)]
    [WebMethod]
    List<Sage.MMSAdmin.DBLayer.AOM.AddOnInfo> GetUserAddOns(string loginName, List<string> selectedRoles, out List<Sage.MMSAdmin.DBLayer.AOM.AddOnValidationInfo> invalidAddons);
}
