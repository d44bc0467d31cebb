/// <summary>
/// How the client sends passwords (see AuthenticationResult).
/// </summary>
public enum PasswordType
{
    ClearText
}
