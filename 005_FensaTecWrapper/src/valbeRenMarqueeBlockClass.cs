/*
 * A managed proxy for a COM class. ComImport, with the Guid as its class ID, lets new
 * valbeRenMarqueeBlockClass() create the COM object. Each extern member marked InternalCall has no
 * managed body, so the runtime passes every call straight to that object. The MarshalAs attributes
 * convert values at the boundary: strings cross as BSTRs and the optional Arg crosses as a
 * VARIANT.
 */
using System.Collections;
using System.Reflection;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace FensaTec.Wrapper;

[ComImport]
[ClassInterface(ClassInterfaceType.None)]
[Guid("3BE1A424-FE45-11D3-8161-005004F658FC")]
[TypeLibType(TypeLibTypeFlags.FCanCreate)]
[DefaultMember("Name")]
public class valbeRenMarqueeBlockClass : IeWareMarqueeBlock, valbeRenMarqueeBlock
{
    /// <summary>
    /// DispId -4 is the standard COM ID for a new enumerator. The custom marshaler wraps the
    /// IEnumVARIANT that the object returns as an IEnumerator, which lets foreach run over the
    /// block.
    /// </summary>
    [DispId(-4)]
    [MethodImpl(MethodImplOptions.InternalCall)]
    [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalType = "System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=2.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")]
    extern virtual public IEnumerator GetEnumerator();

    [DispId(233)]
    [MethodImpl(MethodImplOptions.InternalCall)]
    extern virtual public bool Validate();

    /// <summary>
    /// Arg is Optional, so a C# caller may leave it out, and the runtime then passes a
    /// missing-value VARIANT instead of null.
    /// </summary>
    [DispId(1)]
    [MethodImpl(MethodImplOptions.InternalCall)]
    [return: MarshalAs(UnmanagedType.BStr)]
    extern virtual public string Execute([In][Optional][MarshalAs(UnmanagedType.Struct)] object Arg);

    [MethodImpl(MethodImplOptions.InternalCall)]
    [DispId(588)]
    [return: MarshalAs(UnmanagedType.BStr)]
    extern virtual public string LockData([In][Optional][MarshalAs(UnmanagedType.Struct)] object Arg);
    /// <summary>
    /// These accessors are extern too, so each get or set is a call into the COM object, not a
    /// stored field.
    /// </summary>
    public virtual extern bool DisplayForm { get; set; }
    public virtual extern int HorizontalMaximum { get; set; }
    public virtual extern int HorizontalMinimum { get; set; }
    public virtual extern string NewsFamily { get; set; }
    public virtual extern int ScrollSpeed { get; set; }
    public virtual extern string StyleSheet { get; set; }
    public virtual extern string Title { get; set; }
    public virtual extern int VerticalMaximum { get; set; }
    public virtual extern int VerticalMinimum { get; set; }
}
