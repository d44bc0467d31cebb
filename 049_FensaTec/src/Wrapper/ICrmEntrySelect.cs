/*
 * Adds list-selection settings to a screen field: blank and unassigned choices, a lookup family,
 * multiple selection and a SQL string. RemoveLookUp drops one item by its string.
 */
using System.Runtime.InteropServices;
using FensaTec.Wrapper;

namespace FensaTec.Wrapper
{
	[System.Runtime.InteropServices.ComVisible(true)]
	[System.Runtime.InteropServices.InterfaceType(System.Runtime.InteropServices.ComInterfaceType.InterfaceIsIUnknown)]
	public interface ICrmEntrySelect : ICrmEntry
	{
		bool AllowBlank {get; set;}

		bool AllowUnassigned {get; set;}

		string LookupFamily {get; set;}

		bool MultipleSelect {get; set;}

		string SearchSQL {get; set;}
					
		void RemoveLookUp(string Item);
	}
}
