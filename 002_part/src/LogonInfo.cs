/*
 * SOAP header class carrying a session ID and a user name, both empty strings unless set.
 */
using System.Web.Services;
using System.Web.Services.Protocols;

public class LogonInfo : SoapHeader {
    public string SessionID = "";
    public string UserName = "";
}
