#pragma warning disable 1591

namespace FensaTec.Wrapper
{
    using System.Runtime.InteropServices;

    /// <summary>
    /// The interface is dual and ComImport, so early-bound calls use vtable slots in declaration
    /// order, with the base interface's members first. Reordering, inserting or removing a member
    /// here shifts every later slot, and calls then land on the wrong native method.
    /// </summary>
    [ComImport()]
    [Guid("6FAF79F5-FF13-11D3-9F19-0050DA635A8B")]
    [InterfaceType(ComInterfaceType.InterfaceIsDual)]
    [TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable)]
    [System.Reflection.DefaultMember("Name")]
    public interface IeWareMessageBlock : IeWareBlock
    {
        [DispId(1)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string Execute([In][Optional][MarshalAs(UnmanagedType.Struct)] object Arg);

        [DispId(233)]
        bool Validate();

        /// <summary>
        /// DispId -4 is DISPID_NEWENUM. The custom marshaler wraps the returned IEnumVARIANT as an
        /// IEnumerator, and that is what lets a foreach loop walk the block.
        /// </summary>
        [DispId(-4)]
        [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalType = "System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=2.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")]
        System.Collections.IEnumerator GetEnumerator();

        [DispId(588)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string LockData([In][Optional][MarshalAs(UnmanagedType.Struct)] object Arg);

        /// <summary>
        /// All three arguments are marshaled as BSTRs, while RemoveRecipient below accepts only the
        /// address.
        /// </summary>
        [DispId(17)]
        void AddRecipient([MarshalAs(UnmanagedType.BStr)] [In] string Address, [MarshalAs(UnmanagedType.BStr)] [In] string Name, [MarshalAs(UnmanagedType.BStr)] [In] string MsgType);

        [DispId(18)]
        void RemoveRecipient([MarshalAs(UnmanagedType.BStr)] [In] string Address);
        /// <summary>
        /// These properties have no DispId attribute, so only their position fixes how early-bound
        /// calls reach them. Each getter and setter takes its own vtable slot, and the read-only
        /// ones take one slot each.
        /// </summary>
        string mAddressFrom { get; set; }
        string mBody { get; set; }
        string mNameFrom { get; set; }
        string mSubject { get; set; }
        string mErrorMessage { get; }
        bool mSentOK { get; }
        bool mShowBCC { get; set; }
        bool mShowCC { get; set; }
    }

    /// <summary>
    /// This interface declares no base interface, so its vtable holds only the IDispatch members
    /// followed by ChatStyle.
    /// </summary>
    [ComImport()]
    [Guid("024395C8-275B-11D5-A96A-005004A81B13")]
    [InterfaceType(ComInterfaceType.InterfaceIsDual)]
    [TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable)]
    public interface IeWareNMChatBlock
    {
        [DispId(1)]
        bool ChatStyle([MarshalAs(UnmanagedType.BStr)] [In] string Mode, [MarshalAs(UnmanagedType.BStr)] [In] string Value);
    }

    [ComImport()]
    [Guid("AA011781-F7E1-4BEB-B3FF-6CC2DB8D7311")]
    [InterfaceType(ComInterfaceType.InterfaceIsDual)]
    [TypeLibType(TypeLibTypeFlags.FDispatchable | TypeLibTypeFlags.FDual)]
    [System.Reflection.DefaultMember("Name")]
    public interface IeWareOrgGraphicBlock : IeWareGraphicBlock
    {
        /// <summary>
        /// Execute, Validate, GetEnumerator and LockData use the same DispIds as on the message
        /// block, so an IDispatch caller can invoke them by one ID on either block type.
        /// </summary>
        [DispId(1)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string Execute([In][Optional][MarshalAs(UnmanagedType.Struct)] object Arg);

        [DispId(233)]
        bool Validate();

        [DispId(-4)]
        [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalType = "System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=2.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")]
        System.Collections.IEnumerator GetEnumerator();

        [DispId(588)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string LockData([In][Optional][MarshalAs(UnmanagedType.Struct)] object Arg);

        [DispId(20)]
        bool LoadBMP([MarshalAs(UnmanagedType.BStr)] [In] string vFileName);

        [DispId(21)]
        bool LoadJPG([MarshalAs(UnmanagedType.BStr)] [In] string vFileName);

        [DispId(22)]
        bool Grayscale();

        [DispId(23)]
        bool Rotate([In] int angle);

        [DispId(24)]
        bool FlipHoriz();

        [DispId(25)]
        bool FlipVert();

        [DispId(26)]
        bool RoundRect([In] int X1, [In] int Y1, [In] int X2, [In] int Y2, [In] int X3, [In] int Y3);

        [DispId(27)]
        bool PieShape([In] int X1, [In] int Y1, [In] int X2, [In] int Y2, [In] int X3, [In] int Y3, [In] int X4, [In] int Y4);

        [DispId(28)]
        bool Chord([In] int X1, [In] int Y1, [In] int X2, [In] int Y2, [In] int X3, [In] int Y3, [In] int X4, [In] int Y4);

        [DispId(29)]
        bool Ellipse([In] int X1, [In] int Y1, [In] int X2, [In] int Y2);

        [DispId(30)]
        bool Arc([In] int X1, [In] int Y1, [In] int X2, [In] int Y2, [In] int X3, [In] int Y3, [In] int X4, [In] int Y4);

        [DispId(31)]
        bool FontSize([In] int Size);

        [DispId(32)]
        bool PenWidth([In] int Width);

        [DispId(33)]
        bool Rectangle([In] int X1, [In] int Y1, [In] int X2, [In] int Y2);

        [DispId(34)]
        bool TextOut([In] int X, [In] int Y, [MarshalAs(UnmanagedType.BStr)] [In] string Text, [DefaultParameterValue(true), In] bool Transparent);

        [DispId(35)]
        bool MoveTo([In] int X, [In] int Y);

        [DispId(36)]
        bool LineTo([In] int X, [In] int Y);

        [DispId(37)]
        bool SaveAsJPG([MarshalAs(UnmanagedType.BStr)] [In] string destFilename);

        [DispId(38)]
        bool SaveAsWBMP([MarshalAs(UnmanagedType.BStr)] [In] string destFilename);

        [DispId(39)]
        int Script([MarshalAs(UnmanagedType.BStr)] [In] string Text);

        /// <summary>
        /// When Save is left out, the C# compiler puts false in at the call site. A late-bound
        /// caller gets no such default from this declaration.
        /// </summary>
        [DispId(40)]
        bool UpdateValue([In] bool Save = false);

        [DispId(43)]
        bool FontColor([MarshalAs(UnmanagedType.BStr)] [In] string Color);

        [DispId(44)]
        bool PenColor([MarshalAs(UnmanagedType.BStr)] [In] string Color);

        [DispId(45)]
        bool Monochrome([In] bool State);

        /// <summary>
        /// When Colors is left out, the compiler passes 64. The colours and Direction go to the
        /// component as plain strings, and the component interprets them.
        /// </summary>
        [DispId(46)]
        bool GradientFill([MarshalAs(UnmanagedType.BStr)] [In] string StartColor, [MarshalAs(UnmanagedType.BStr)] [In] string EndColor, [MarshalAs(UnmanagedType.BStr)] [In] string Direction, [In] int Colors = 64);

        [DispId(47)]
        bool Resize([In] int X, [In] int Y);

        [DispId(141)]
        bool Animation([MarshalAs(UnmanagedType.BStr)] [In] string Mode, [MarshalAs(UnmanagedType.BStr)] [In] string Value);

        [DispId(142)]
        bool Brush([MarshalAs(UnmanagedType.BStr)] [In] string Mode, [MarshalAs(UnmanagedType.BStr)] [In] string Value);

        [DispId(143)]
        bool Effect([MarshalAs(UnmanagedType.BStr)] [In] string Mode, [MarshalAs(UnmanagedType.BStr)] [In] string Value);

        [DispId(146)]
        bool LoadImage([MarshalAs(UnmanagedType.BStr)] [In] string FileName);

        [DispId(147)]
        bool Pen([MarshalAs(UnmanagedType.BStr)] [In] string Mode, [MarshalAs(UnmanagedType.BStr)] [In] string Value);

        [DispId(148)]
        bool Font([MarshalAs(UnmanagedType.BStr)] [In] string Mode, [MarshalAs(UnmanagedType.BStr)] [In] string Value);

        [DispId(149)]
        bool TextOutCenter([In] int Left, [In] int Top, [In] int Right, [In] int Bottom, [MarshalAs(UnmanagedType.BStr)] [In] string Text, [In] bool Transparent, [In] bool Ellipse);

        /// <summary>
        /// OrgTree has DispId 3, apart from the run of IDs the drawing methods use. Dispatch IDs
        /// must match the server's type library, whatever order the members appear in here.
        /// </summary>
        [DispId(3)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string OrgTree([MarshalAs(UnmanagedType.BStr)] [In] string Mode, [MarshalAs(UnmanagedType.BStr)] [In] string Value);
    }
}
