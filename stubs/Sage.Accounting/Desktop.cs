// Stand-in for the ERP business-object layer: what the ERP desktop holds for a signed-in session
// (the user and the active company, set by the desktop before it calls a launcher), the base of
// the ERP's exceptions, and the database-update contract the ERP's database maintenance calls.
// Sign-in is not rebuilt: the desktop host sets the user and company it was given.
using System;
using System.Data;

namespace Sage.Accounting
{
    public partial class Application
    {
        /// <summary>The user signed in to the desktop.</summary>
        public static User ActiveUser { get; set; }

        /// <summary>The company the desktop has open.</summary>
        public static Company StaticActiveCompany { get; set; }
    }

    public partial class Company
    {
        /// <summary>The company's number in the site's company list.</summary>
        public int Number { get { return Get<int>(); } set { Set(value); } }

        /// <summary>The server that holds the company's databases.</summary>
        public string Server { get { return Get<string>(); } set { Set(value); } }
    }

    public class User
    {
        public string UserName { get; set; }
    }
}

namespace Sage.Accounting.Exceptions
{
    public class SageAccountingException : Exception
    {
        public SageAccountingException(string message) : base(message) { }
        public SageAccountingException(string message, Exception inner) : base(message, inner) { }
    }
}

namespace Sage.Accounting.Database.SQL
{
    public enum DatabaseType
    {
        SQLServer,
    }

    /// <summary>A builder that creates or brings up to date one of the ERP's databases.</summary>
    public interface IDatabaseUpdate
    {
        void Create(IDbConnection databaseConnection);
        void Update(IDbConnection databaseConnection);
        DatabaseType SupportsDatabaseType { get; }
        string DatabaseName { get; set; }
    }
}
