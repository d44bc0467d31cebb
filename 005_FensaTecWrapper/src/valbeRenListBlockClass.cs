/*
 * Wraps a COM list block. Besides the shared block members, it manages child blocks (add, get and
 * delete), buttons, and grid columns. The column calls return valbeRenGridColBlock interfaces, so
 * column settings are then made on those column wrappers. GetBlock, DeleteBlock, GetGridCol and
 * DeleteGridCol look items up by the same name strings used when adding them.
 */
using System;
using System.Collections;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace FensaTec.Wrapper
{
	[ClassInterface(ClassInterfaceType.None), ComImport, TypeLibType(TypeLibTypeFlags.FCanCreate), Guid("81D24DF3-06F3-46E4-9A4E-7510E5B7CC10")]
	public class valbeRenListBlockClass : IeWareListBlock, valbeRenListBlock
	{
		// Methods

		[DispId(1), MethodImpl(MethodImplOptions.InternalCall)]
		[return: MarshalAs(UnmanagedType.BStr)]
		public virtual extern string Execute([In, Optional, MarshalAs(UnmanagedType.Struct)] object Arg);
		
		[DispId(233), MethodImpl(MethodImplOptions.InternalCall)]
		public virtual extern bool Validate();
		
		[DispId(-4), MethodImpl(MethodImplOptions.InternalCall)]
		[return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalType="System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=2.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")]
		public virtual extern IEnumerator GetEnumerator();
		
		[MethodImpl(MethodImplOptions.InternalCall), DispId(588)]
		[return: MarshalAs(UnmanagedType.BStr)]
		public virtual extern string LockData([In, Optional, MarshalAs(UnmanagedType.Struct)] object Arg);

		/// <summary>
		/// NewBlock is marshaled as a VARIANT, so a block object or another value can be passed. If
		/// Position is omitted, -1 is sent. The result is returned as an interface pointer typed
		/// IeWareBlock.
		/// </summary>
		[DispId(0x209), MethodImpl(MethodImplOptions.InternalCall)]
		[return: MarshalAs(UnmanagedType.Interface)]
		public virtual extern IeWareBlock AddBlock([In, MarshalAs(UnmanagedType.Struct)] object NewBlock, [In] int Position = -1);

		[DispId(0x20a), MethodImpl(MethodImplOptions.InternalCall)]
		[return: MarshalAs(UnmanagedType.Interface)]
		public virtual extern IeWareBlock GetBlock([In, MarshalAs(UnmanagedType.BStr)] string BlockName);

		/// <summary>
		/// AddButton and DeleteBlock return void, so a caller has no return value to check for
		/// success.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall), DispId(0x20e)]
		public virtual extern void AddButton([In, MarshalAs(UnmanagedType.BStr)] string ButtonString);

		[DispId(0x210), MethodImpl(MethodImplOptions.InternalCall)]
		public virtual extern void DeleteBlock([In, MarshalAs(UnmanagedType.BStr)] string BlockName);

		/// <summary>
		/// The column calls use DispIds 7 to 9. The block calls use 0x209, 0x20a, 0x20e and 0x210,
		/// which are 521, 522, 526 and 528. A caller that omits the optional arguments sends
		/// Position -1 and AllowOrderBy false.
		/// </summary>
		[DispId(7), MethodImpl(MethodImplOptions.InternalCall)]
		[return: MarshalAs(UnmanagedType.Interface)]
		public virtual extern valbeRenGridColBlock AddGridCol([In, MarshalAs(UnmanagedType.BStr)] string ColName, [In] int Position = -1, [In] bool AllowOrderBy = false);

		[MethodImpl(MethodImplOptions.InternalCall), DispId(8)]
		[return: MarshalAs(UnmanagedType.Interface)]
		public virtual extern valbeRenGridColBlock GetGridCol([In, MarshalAs(UnmanagedType.BStr)] string ColName);

		/// <summary>
		/// DeleteGridCol returns nothing, so whether the name existed is not reported.
		/// </summary>
		[DispId(9), MethodImpl(MethodImplOptions.InternalCall)]
		public virtual extern void DeleteGridCol([In, MarshalAs(UnmanagedType.BStr)] string ColName);
	    public virtual extern bool DisplayForm { get; set; }
	}
}
