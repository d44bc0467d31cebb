/// <summary>
/// Exception thrown when a web method is run without valid logon information.
/// </summary>
public class IncorectLogonInfoHeaderException : System.Exception
{
    private string _MethodName;
    public IncorectLogonInfoHeaderException() : base("You must be logged on to run this web service.")
    {
        // The parameterless form leaves MethodName empty rather than null.
        this._MethodName = "" ;
    }
    /// <summary>
    /// The name is quoted inside the message, so "GetUsers" gives: You must be logged on to run the
    /// "GetUsers" web service.
    /// </summary>
    public IncorectLogonInfoHeaderException(string methodname) : base("You must be logged on to run the \"" + methodname + "\" web service.")
    {
        this._MethodName = methodname;
    }
    /// <summary>
    /// Setting this later does not change Message, which is fixed when the constructor runs.
    /// </summary>
    public string MethodName
    {
        [System.Diagnostics.DebuggerStepThrough]
        get
        {
            return this._MethodName;
        }
        [System.Diagnostics.DebuggerStepThrough]
        set
        {
            this._MethodName = value;
        }
    }
}
