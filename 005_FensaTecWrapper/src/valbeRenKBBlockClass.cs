/*
 * Wraps a COM block object that exposes only the common block members: Execute, Validate,
 * enumeration, LockData and DisplayForm. Each extern call is routed by DispId to the COM instance
 * created from the class Guid, so this class holds no managed state of its own.
 */
using System;
using System.Collections;
using System.Reflection;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace FensaTec.Wrapper
{
	[Guid("FB0DCCE3-0F83-11D4-817E-005004F658FC"), DefaultMember("Name"), ClassInterface(ClassInterfaceType.None), ComImport, TypeLibType(TypeLibTypeFlags.FCanCreate)]
	public class valbeRenKBBlockClass : IeWareKBBlock, valbeRenKBBlock
	{
		// Methods

		[MethodImpl(MethodImplOptions.InternalCall), DispId(1)]
		[return: MarshalAs(UnmanagedType.BStr)]
		public virtual extern string Execute([In, Optional, MarshalAs(UnmanagedType.Struct)] object Arg);

		/// <summary>
		/// DispId 233 matches Validate on the other block classes.
		/// </summary>
		[DispId(233), MethodImpl(MethodImplOptions.InternalCall)]
		public virtual extern bool Validate();

		/// <summary>
		/// DispId -4 is the standard enumerator id, and the marshaler bridges it to IEnumerator.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall), DispId(-4)]
		[return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalType="System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=2.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")]
		public virtual extern IEnumerator GetEnumerator();
		
		/// <summary>
		/// An omitted Arg is passed as Missing.Value, so COM receives a 'parameter not found'
		/// VARIANT.
		/// </summary>
		[DispId(588), MethodImpl(MethodImplOptions.InternalCall)]
		[return: MarshalAs(UnmanagedType.BStr)]
		public virtual extern string LockData([In, Optional, MarshalAs(UnmanagedType.Struct)] object Arg);
	    public virtual extern bool DisplayForm { get; set; }
	}
}
