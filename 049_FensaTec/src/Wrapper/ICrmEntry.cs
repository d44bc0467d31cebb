/*
 * Declares one screen field for COM clients: caption, layout, default, jump, script and validation
 * settings. All of these can be read and written except EntryType, which has only a getter.
 * ICrmEntrySelect and ICrmEntryDotNet extend it, and ICrmEntryGroup and ICrmMetadata return it.
 */
using System.Runtime.InteropServices;
using FensaTec.Wrapper;

namespace FensaTec.Wrapper
{
	[System.Runtime.InteropServices.ComVisible(true)]
	[System.Runtime.InteropServices.InterfaceType(System.Runtime.InteropServices.ComInterfaceType.InterfaceIsIUnknown)]
	public interface ICrmEntry
	{
		string Caption {get; set;}

		string CaptionFamily {get; set;}

		int CaptionPos {get; set;}

		string CreateScript {get; set;}

		int DefaultType {get; set;}
		string DefaultValue {get; set;}

		int EntryType {get;}

		int Height {get; set;}

		bool Hidden{get; set;}
		
		int JumpAction {get; set;}

		string JumpCustomPage {get; set;}

		string JumpEntity {get; set;}

		int JumpKey {get; set;}

		int MaxLength {get; set;}

        /// <summary>
        /// Represent Entry fieldName
        /// </summary>
		string Name {get; set;}

		bool NewLine {get; set;}

		string OnChangeScript {get; set;}

		bool ReadOnly {get; set;}

		bool Required {get; set;}

		int Size {get; set;}

		string ValidateScript {get; set;}

		int Width {get; set;}

	}
}
