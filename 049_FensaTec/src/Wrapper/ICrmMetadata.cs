/*
 * Declares a COM-visible lookup and factory point. It returns grids, screens and table information
 * by name or key, creates entries and grid columns with or without a type number, reads parameters
 * and translations, and checks whether a table is allowed.
 */
namespace FensaTec.Wrapper
{
	using System.Runtime.InteropServices;
	using FensaTec.Wrapper;

	[System.Runtime.InteropServices.InterfaceTypeAttribute(System.Runtime.InteropServices.ComInterfaceType.InterfaceIsIUnknown)]
	[System.Runtime.InteropServices.ComVisibleAttribute(true)]
	public interface ICrmMetadata
	{
		ICrmGrid GetGrid(string AGridName);

		string GetParam(string AParamName);

		ICrmEntryGroup GetScreen(string AScreenName);
				
		ICrmTableInfo GetTableInfo(string ATableName);

		ICrmTableInfo GetTableInfoFromKey(int KeyIndex);
		
		ICrmEntry CreateEntry(string AFieldName);

		ICrmEntry CreateEntryType(string AFieldName, int AType);

		ICrmGridCol CreateGridCol(string AFieldName);

		ICrmGridCol CreateGridColType(string AFieldName, int AType);

		string GetTrans(string AFamily, string ACode);

		/// <summary>
		/// This GetTrans differs from the one above only by ANoHotTranslate; COM has no
		/// overloading, so the type library exporter gives it a decorated name such as GetTrans_2.
		/// </summary>
		string GetTrans(string AFamily, string ACode, bool ANoHotTranslate);

		ICrmTranslationFamily GetTranslationFamily(string aFamilyName);

		bool TableAllowed(string ATableName);
	
	}
}
