/*
 * Wraps a COM grid column object whose members are limited to the common block calls (Execute,
 * Validate, enumeration, LockData) plus DisplayForm. Each extern member is routed by its DispId to
 * the COM instance behind the class Guid.
 */
using System;
using System.Collections;
using System.Reflection;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace FensaTec.Wrapper
{
	/// <summary>
	/// Column block wrapper; AddGridCol and GetGridCol on the list block return this type through
	/// its valbeRenGridColBlock interface. The Guid must match the registered class.
	/// </summary>
	[ClassInterface(ClassInterfaceType.None), ComImport, Guid("E57E69E7-37A7-11D4-B269-0050DA36164A"), DefaultMember("Name"), TypeLibType(TypeLibTypeFlags.FCanCreate)]
	public class valbeRenGridColBlockClass : IeWareGridColBlock, valbeRenGridColBlock
	{
		// Methods

		[DispId(1), MethodImpl(MethodImplOptions.InternalCall)]
		[return: MarshalAs(UnmanagedType.BStr)]
		public virtual extern string Execute([In, Optional, MarshalAs(UnmanagedType.Struct)] object Arg);
		
		/// <summary>
		/// DispId 233 matches Validate on the other block classes.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall), DispId(233)]
		public virtual extern bool Validate();
		
		/// <summary>
		/// DispId -4 marks the enumerator. The custom marshaler turns the COM enumerator into an
		/// IEnumerator that foreach can use.
		/// </summary>
		[DispId(-4), MethodImpl(MethodImplOptions.InternalCall)]
		[return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalType="System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=2.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")]
		public virtual extern IEnumerator GetEnumerator();
		
		/// <summary>
		/// An omitted Arg is sent as Missing.Value, that is, as a 'parameter not found' VARIANT.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall), DispId(588)]
		[return: MarshalAs(UnmanagedType.BStr)]
		public virtual extern string LockData([In, Optional, MarshalAs(UnmanagedType.Struct)] object Arg);
	    /// <summary>
	    /// DisplayForm has no DispId attribute and is reached through the implemented interfaces.
	    /// </summary>
	    public virtual extern bool DisplayForm { get; set; }
	}
}
