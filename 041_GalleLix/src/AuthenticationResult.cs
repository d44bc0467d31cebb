/// <summary>
/// Holds two settings as plain get/set properties with no checks: a PasswordType for password
/// handling and a flag for authenticating on every call.
/// </summary>
public class AuthenticationResult
{
    public AuthenticationResult()
    {
    }

    private PasswordType oPasswordHandlingField;

    private bool bAuthenticationOnEveryCallField;

    public PasswordType PasswordHandling
    {
        get {return this.oPasswordHandlingField;}
        set {this.oPasswordHandlingField = value;}
    }

    public bool AuthenticationOnEveryCall
    {
        get {return this.bAuthenticationOnEveryCallField; }
        set {this.bAuthenticationOnEveryCallField = value;}
    }
}
