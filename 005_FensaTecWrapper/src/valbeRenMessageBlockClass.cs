/*
 * A managed proxy for a second COM class that follows the same pattern. Creating it with new
 * activates the COM object by its Guid, and each extern method and property is passed on to that
 * object. BSTR strings carry the recipient and message text. The bool and string results are
 * whatever the COM object returns, and this class never inspects them.
 */
using System.Collections;
using System.Reflection;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace FensaTec.Wrapper;

[ComImport]
[ClassInterface(ClassInterfaceType.None)]
[Guid("6FAF79F7-FF13-11D3-9F19-0050DA635A8B")]
[TypeLibType(TypeLibTypeFlags.FCanCreate)]
[DefaultMember("Name")]
public class valbeRenMessageBlockClass : IeWareMessageBlock, valbeRenMessageBlock
{
    [DispId(233)]
    [MethodImpl(MethodImplOptions.InternalCall)]
    extern virtual public bool Validate();

    /// <summary>
    /// DispId -4 marks the standard new-enumerator member. The custom marshaler turns the COM
    /// enumerator into an IEnumerator, so foreach works on this block.
    /// </summary>
    [DispId(-4)]
    [MethodImpl(MethodImplOptions.InternalCall)]
    [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalType = "System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=2.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")]
    extern virtual public IEnumerator GetEnumerator();

    [MethodImpl(MethodImplOptions.InternalCall)]
    [DispId(1)]
    [return: MarshalAs(UnmanagedType.BStr)]
    extern virtual public string Execute([In][Optional][MarshalAs(UnmanagedType.Struct)] object Arg);

    [MethodImpl(MethodImplOptions.InternalCall)]
    [DispId(588)]
    [return: MarshalAs(UnmanagedType.BStr)]
    extern virtual public string LockData([In][Optional][MarshalAs(UnmanagedType.Struct)] object Arg);

    [DispId(18)]
    [MethodImpl(MethodImplOptions.InternalCall)]
    extern virtual public void RemoveRecipient([In][MarshalAs(UnmanagedType.BStr)] string Address);

    /// <summary>
    /// All three arguments are required and go across as BSTRs. A null string arrives at the COM
    /// object as a null BSTR, not as an empty one.
    /// </summary>
    [DispId(17)]
    [MethodImpl(MethodImplOptions.InternalCall)]
    extern virtual public void AddRecipient([In][MarshalAs(UnmanagedType.BStr)] string Address, [In][MarshalAs(UnmanagedType.BStr)] string Name, [In][MarshalAs(UnmanagedType.BStr)] string MsgType);
    public virtual extern bool DisplayForm { get; set; }
    public virtual extern string mAddressFrom { get; set; }
    public virtual extern string mBody { get; set; }
    /// <summary>
    /// mErrorMessage and mSentOK have getters only, so callers can read them, but the compiler
    /// rejects any attempt to assign them.
    /// </summary>
    public virtual extern string mErrorMessage { get; }
    public virtual extern string mNameFrom { get; set; }
    public virtual extern bool mSentOK { get; }
    public virtual extern bool mShowBCC { get; set; }
    public virtual extern bool mShowCC { get; set; }
    public virtual extern string mSubject { get; set; }
}
