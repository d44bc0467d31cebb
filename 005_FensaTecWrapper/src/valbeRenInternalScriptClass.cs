/*
 * Wraps a COM scripting helper with three calls: logging a message at an integer level, reading a
 * named form value, and looking up a translation by a family and a caption. Strings cross as
 * BSTRs.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace FensaTec.Wrapper
{
	[ComImport, TypeLibType(TypeLibTypeFlags.FCanCreate), Guid("875DA9F5-833C-4E73-9F26-D97FD7C947EE"), ClassInterface(ClassInterfaceType.None)]
	public class valbeRenInternalScriptClass : IeWareInternalScript, valbeRenInternalScript
	{
		// Methods

		[MethodImpl(MethodImplOptions.InternalCall), DispId(6)]
		public virtual extern void LogMessage([In, MarshalAs(UnmanagedType.BStr)] string Message, [In] int LogLevel);
		
		/// <summary>
		/// SpecialName flags this as a property-accessor name, yet it is declared as a plain
		/// method. When Index is omitted, the C# compiler passes default(int), which is 0.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall), DispId(7), SpecialName]
		[return: MarshalAs(UnmanagedType.BStr)]
		public virtual extern string get_FormValues([In, MarshalAs(UnmanagedType.BStr)] string Item, [In, Optional] int Index);
		
		/// <summary>
		/// Both strings are required. The result comes back as a BSTR converted to a .NET string.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall), DispId(8)]
		[return: MarshalAs(UnmanagedType.BStr)]
		public virtual extern string GetTrans([In, MarshalAs(UnmanagedType.BStr)] string vFamily, [In, MarshalAs(UnmanagedType.BStr)] string vCaption);
	}
}
