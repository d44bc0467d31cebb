/// <summary>
/// Holds a client's IP address string and a ClientInformation object as plain settable properties
/// with no checks on either; ToString returns only the IP, or null when it was never set.
/// </summary>
public class LoggedUserInformation
{
    #region Public Properties...
    private ClientInformation _clientInformation = null;
    private string _strClientIP;

    public ClientInformation ClientInformation
    {
        [System.Diagnostics.DebuggerStepThrough()]
        get
        {
            return _clientInformation;
        }
        [System.Diagnostics.DebuggerStepThrough()]
        set
        {
            _clientInformation = value;
        }
    }

    public string ClientIP
    {
        [System.Diagnostics.DebuggerStepThrough()]
        get
        {
            return _strClientIP;
        }
        [System.Diagnostics.DebuggerStepThrough()]
        set
        {
            _strClientIP = value;
        }
    }
    #endregion

    public override string ToString()
    {
        return _strClientIP;
    }
}
