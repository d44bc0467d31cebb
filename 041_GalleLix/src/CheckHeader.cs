/*
 * Defines a SOAP header that carries a user name, password, company name, session id and thread id
 * with a web service call. Each string starts as an empty string rather than null, and ThreadId
 * starts at zero. ToString joins all five values, separated by commas.
 */
using System.Web.Services.Protocols;

/// <summary>
/// The checkheader for testing web session management
/// </summary>
public class CheckHeader : SoapHeader
{
    private int _threadID;

    public string UserName
    {
        get { return _userName; }
        set { _userName = value; }
    }

    public string Password
    {
        get { return _password; }
        set { _password = value; }
    }
    public string CompanyName
    {
        get { return _companyName; }
        set { _companyName = value; }
    }
    public string SessionId
    {
        get { return _sessionId; }
        set { _sessionId = value; }
    }
    public int ThreadId
    {
      get { return _threadID; }
      set { _threadID = value; }
    }

    public override string ToString()
    {
        // For example, user "ann", password "pw", company "acme", session "s1" and thread 3 give
        // "ann, pw, acme, s1, 3".
        return string.Format("{0}, {1}, {2}, {3}, {4}", UserName, Password, CompanyName, SessionId, ThreadId);
    }

    private string _userName = string.Empty;
    private string _password = string.Empty;
    private string _companyName = string.Empty;
    private string _sessionId = string.Empty;
}
