// Stand-in for the data access application block (Microsoft.Practices.EnterpriseLibrary.Data), which no
// registry here serves. The add-on library only names Database as a parameter type.
namespace Microsoft.Practices.EnterpriseLibrary.Data
{
    /// <summary>A database the application block opens connections to.</summary>
    public abstract class Database
    {
    }
}
