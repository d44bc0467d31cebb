/*
 * Declares a COM contract with read-only connection names and calls for field, cookie and
 * server-variable lookups, redirects, record locks and explicit transactions. As an IUnknown-only
 * interface it reaches COM clients through vtable slots in the order written. Reordering or
 * inserting members would therefore break clients built against the existing layout.
 */
namespace FensaTec.Wrapper
{
	using System.Runtime.InteropServices;
	using FensaTec.Wrapper;

	[System.Runtime.InteropServices.InterfaceTypeAttribute(System.Runtime.InteropServices.ComInterfaceType.InterfaceIsIUnknown)]
	[System.Runtime.InteropServices.ComVisibleAttribute(true)]
	public interface ICrmDispatch
	{
		string Database
		{
			get;
		}

		string Host
		{
			get;
		}

		string InstallName
		{
			get;
		}
        
        /// <summary>
        /// Represent TabGroupName associated to the tabset.
        /// </summary>
        string TabGroupName
        {
            get;
        }

		void Commit();
		string ContentField(string AFieldName);
		string EitherField(string AFieldName);
		void FreeLocks();
		string GetCookie(string AFieldName);
		string GetLock(string ATableName, int ARecordId);
		string GetVersionInfo();
		string QueryField(string AFieldName);
		void Redirect(string AUrl);
		void Rollback();
		string ServerVariable(string VariableName);
		void SetCookie(string AFieldName, string AValue);

		/// <summary>
		/// StartTransaction, Commit and Rollback are separate calls, so pairing each start with one
		/// commit or rollback is left to the caller.
		/// </summary>
		void StartTransaction();
	}
}
