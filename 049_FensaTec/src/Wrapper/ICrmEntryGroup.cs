/*
 * Declares a COM-visible group of screen fields. The group renders edit or view HTML from either a
 * numeric data source or a supplied IeWareRecord, fills a record from content, builds search SQL
 * and validates.
 */
using System.Runtime.InteropServices;
using FensaTec.Wrapper;

namespace FensaTec.Wrapper
{
	[System.Runtime.InteropServices.ComVisible(true)]
	[System.Runtime.InteropServices.InterfaceType(System.Runtime.InteropServices.ComInterfaceType.InterfaceIsIUnknown)]
	public interface ICrmEntryGroup
	{
		string CustomContent {get; set;}

		string Title {get; set;}

        /// <summary>
        /// Represent the EntityName of the table handled.
        /// </summary>
		string EntityName {get;}
        
		void FillEntityFromContent(IeWareRecord AEntity);

		string GetEditHtml(int ADataSource);

		string GetEditHtmlFromEntity(IeWareRecord AEntity);

		ICrmEntry GetEntry(string AFieldName);

		string GetSqlForSearch();

		string GetViewHtml(int ADataSource);

		string GetViewHtmlFromEntity(IeWareRecord AEntity);

		bool RemoveEntry(string AFieldName);

        /// <summary>
        /// Ensure data could be serialized according entriesRules
        /// </summary>
		bool Validate();
		/// <summary>
		/// GetEntryCount and GetEntryByIndex sit beside lookup by field name, and AddEntry takes a
		/// position and a replace flag, the same shape as AddGridCol on ICrmGrid.
		/// </summary>
		int GetEntryCount();
		ICrmEntry GetEntryByIndex(int index);

		bool AddEntry(ICrmEntry AEntry, int index, bool replace);
	}
}
