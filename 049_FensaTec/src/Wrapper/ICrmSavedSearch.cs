/*
 * Declares saved-search calls: one returns an HTML fragment from two flags, one property reports a
 * flag, and two methods take the same SQL and group-field strings and return success.
 */
namespace FensaTec.Wrapper
{
	using System.Runtime.InteropServices;
	using FensaTec.Wrapper;

	[System.Runtime.InteropServices.InterfaceTypeAttribute(System.Runtime.InteropServices.ComInterfaceType.InterfaceIsIUnknown)]
	[System.Runtime.InteropServices.ComVisibleAttribute(true)]
	public interface ICrmSavedSearch
	{

		string getSavedSearchHTML(bool AIsRecords, bool ASelectonly);

		bool isSavedSearch{get;}

		bool SaveSearch(string ASQL, string AGroupSrchFlds);
		bool ProcessSavedSearch(string ASQL, string AGroupSrchFlds);

	}
}
