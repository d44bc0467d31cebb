/*
 * A managed proxy for a COM class whose one declared member, ChatStyle, passes two BSTR strings to
 * the COM object and returns its bool result.
 */
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace FensaTec.Wrapper;

[ComImport]
[ClassInterface(ClassInterfaceType.None)]
[Guid("024395CA-275B-11D5-A96A-005004A81B13")]
[TypeLibType(TypeLibTypeFlags.FCanCreate)]
public class valbeRenNMChatBlockClass : IeWareNMChatBlock, valbeRenNMChatBlock
{
    [MethodImpl(MethodImplOptions.InternalCall)]
    [DispId(1)]
    extern virtual public bool ChatStyle([In][MarshalAs(UnmanagedType.BStr)] string Mode, [In][MarshalAs(UnmanagedType.BStr)] string Value);
}
