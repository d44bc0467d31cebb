/*
 * Exposes one COM call, InsertRecord (DispId 2), which takes four BSTR strings and returns a BSTR.
 * The call runs on the COM object created from the class Guid.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace FensaTec.Wrapper
{
	[ComImport, ClassInterface(ClassInterfaceType.None), TypeLibType(TypeLibTypeFlags.FCanCreate), Guid("8466C019-0DFA-4417-BFA0-A5532BF9DD87")]
	public class valbeRenInsertRecordClass : IeWareInsertRecord, valbeRenInsertRecord
	{
		// Methods

		[MethodImpl(MethodImplOptions.InternalCall), DispId(2)]
		[return: MarshalAs(UnmanagedType.BStr)]
		public virtual extern string InsertRecord([In, MarshalAs(UnmanagedType.BStr)] string Param1, [In, MarshalAs(UnmanagedType.BStr)] string Param2, [In, MarshalAs(UnmanagedType.BStr)] string Param3, [In, MarshalAs(UnmanagedType.BStr)] string Param4);
	}
}
