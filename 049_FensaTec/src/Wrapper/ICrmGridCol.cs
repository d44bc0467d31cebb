/*
 * Declares one grid column: alignment, ordering, custom action, jump, heading and visibility
 * settings, plus a type that can only be read.
 */
using System.Runtime.InteropServices;
using FensaTec.Wrapper;

namespace FensaTec.Wrapper
{	
	[System.Runtime.InteropServices.ComVisible(true)]
	[System.Runtime.InteropServices.InterfaceType(System.Runtime.InteropServices.ComInterfaceType.InterfaceIsIUnknown)]
	public interface ICrmGridCol 
	{
		string Alignment {get; set;}

		bool AllowOrderBy {get; set;}

		string CreateScript {get; set;}

		string CustomActionFile {get; set;}

		string CustomFunction {get; set;}

		string CustomIdField {get; set;}

		string FieldName {get; set;}

		int JumpAction {get; set;}

		string JumpEntity {get; set;}

		int JumpKey {get; set;}
		
		bool OrderByDesc {get; set;}

		bool ShowHeading {get; set;}
		
		bool ShowSelectAsGif {get; set;}

		bool Visible {get; set;}

		/// <summary>
		/// GridColType has no setter, as EntryType on ICrmEntry has none, so this interface offers
		/// no way to change a column's type.
		/// </summary>
		int GridColType {get;}
	}
}
