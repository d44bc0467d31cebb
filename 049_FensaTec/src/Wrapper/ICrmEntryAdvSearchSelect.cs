/*
 * Adds search-select settings to a select entry, such as entity, table, view and id fields, tied
 * fields, a restrictor and multiple selection. ICrmEntry is already inherited through
 * ICrmEntrySelect, so naming it again adds no members.
 */
using System.Runtime.InteropServices;
using FensaTec.Wrapper;

namespace FensaTec.Wrapper
{
	[System.Runtime.InteropServices.ComVisible(true)]
	[System.Runtime.InteropServices.InterfaceType(System.Runtime.InteropServices.ComInterfaceType.InterfaceIsIUnknown)]
	public interface ICrmEntryAdvSearchSelect : ICrmEntrySelect, ICrmEntry
	{
		string SearchEntity {get; set;}

		string TiedFields {get; set;}

		string SearchTable {get; set;}

		string ViewField {get; set;}

		string ssViewFields {get; set;}

		string IdField { get; set; }

		bool SearchMultiple { get; set; }

		string Restrictor { get; set; }
		
		bool DisableValueHyperlinking { get; set; }

	}
}
