#pragma warning disable 1591

namespace FensaTec.Wrapper
{
    using System.Reflection;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    /// <summary>
    /// The Guid must match the server's interface ID exactly, or every cast to this interface
    /// fails. FDual means calls can go through the vtable or through IDispatch. DefaultMember names
    /// Name as the member that late-bound callers reach when they use the object without naming a
    /// member.
    /// </summary>
    [ComImport, Guid("4403EFE1-0195-11D4-91A4-005004A840A5"), TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable), DefaultMember("Name")]
    public interface IeWareGraphicBlock : IeWareBlock
    {
        /// <summary>
        /// The CLR lays out a ComImport interface's vtable only from the members declared in that
        /// interface, in source order. These four shared members therefore open this interface and
        /// each block interface below, and inserting, removing or reordering any member shifts
        /// every later slot and misroutes calls.
        /// </summary>
        [DispId(1), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string Execute([In, Optional, MarshalAs(UnmanagedType.Struct)] object Arg);
        
        [DispId(233), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        bool Validate();
        
        /// <summary>
        /// DispId -4 is the standard DISPID_NEWENUM. The custom marshaler wraps the server's
        /// IEnumVARIANT as an IEnumerator, so foreach over the block works.
        /// </summary>
        [DispId(-4), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalType = "System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=2.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")]
        System.Collections.IEnumerator GetEnumerator();

        /// <summary>
        /// Arg travels as a VARIANT and is marked Optional, so callers may leave it out. The result
        /// comes back as a BSTR string.
        /// </summary>
        [DispId(588), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string LockData([In, Optional, MarshalAs(UnmanagedType.Struct)] object Arg);

        /// <summary>
        /// None of these methods uses PreserveSig. A failing HRESULT from the server is thrown as
        /// an exception, and the bool is the server's own return value, so a call can return false
        /// without throwing.
        /// </summary>
        [DispId(20), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        bool LoadBMP([In, MarshalAs(UnmanagedType.BStr)] string vFileName);

        [DispId(21), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        bool LoadJPG([In, MarshalAs(UnmanagedType.BStr)] string vFileName);

        [DispId(22), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        bool Grayscale();

        [DispId(23), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        bool Rotate([In] int angle);

        [DispId(24), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        bool FlipHoriz();

        [DispId(25), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        bool FlipVert();

        /// <summary>
        /// The coordinates pass straight through as 32-bit ints. This wrapper does no range or
        /// ordering checks, so any validation is up to the server.
        /// </summary>
        [DispId(26), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        bool RoundRect([In] int X1, [In] int Y1, [In] int X2, [In] int Y2, [In] int X3, [In] int Y3);

        [DispId(27), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        bool PieShape([In] int X1, [In] int Y1, [In] int X2, [In] int Y2, [In] int X3, [In] int Y3, [In] int X4, [In] int Y4);

        [DispId(28), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        bool Chord([In] int X1, [In] int Y1, [In] int X2, [In] int Y2, [In] int X3, [In] int Y3, [In] int X4, [In] int Y4);

        [DispId(29), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        bool Ellipse([In] int X1, [In] int Y1, [In] int X2, [In] int Y2);

        [DispId(30), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        bool Arc([In] int X1, [In] int Y1, [In] int X2, [In] int Y2, [In] int X3, [In] int Y3, [In] int X4, [In] int Y4);

        [DispId(31), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        bool FontSize([In] int Size);

        [DispId(32), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        bool PenWidth([In] int Width);

        [DispId(33), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        bool Rectangle([In] int X1, [In] int Y1, [In] int X2, [In] int Y2);

        /// <summary>
        /// Transparent carries a default of true in metadata through DefaultParameterValue, unlike
        /// the '= false' defaults used by UpdateValue and AddGridCol.
        /// </summary>
        [DispId(34), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        bool TextOut([In] int X, [In] int Y, [In, MarshalAs(UnmanagedType.BStr)] string Text, [In, DefaultParameterValue(true)] bool Transparent);

        [DispId(35), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        bool MoveTo([In] int X, [In] int Y);

        [DispId(36), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        bool LineTo([In] int X, [In] int Y);

        [DispId(37), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        bool SaveAsJPG([In, MarshalAs(UnmanagedType.BStr)] string destFilename);

        [DispId(38), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        bool SaveAsWBMP([In, MarshalAs(UnmanagedType.BStr)] string destFilename);

        /// <summary>
        /// Unlike the drawing calls, this returns an int from the server rather than a success
        /// flag.
        /// </summary>
        [DispId(39), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        int Script([In, MarshalAs(UnmanagedType.BStr)] string Text);

        /// <summary>
        /// C# compiles optional defaults into each call site. Changing the false here affects only
        /// callers that are recompiled.
        /// </summary>
        [DispId(40), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        bool UpdateValue([In] bool Save = false);

        [DispId(43), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        bool FontColor([In, MarshalAs(UnmanagedType.BStr)] string Color);

        [DispId(44), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        bool PenColor([In, MarshalAs(UnmanagedType.BStr)] string Color);

        [DispId(45), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        bool Monochrome([In] bool State);

        /// <summary>
        /// When Colors is omitted, callers pass 64. The three colour and direction strings go to
        /// the server as BSTRs without being checked here.
        /// </summary>
        [DispId(46), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        bool GradientFill([In, MarshalAs(UnmanagedType.BStr)] string StartColor, [In, MarshalAs(UnmanagedType.BStr)] string EndColor, [In, MarshalAs(UnmanagedType.BStr)] string Direction, [In] int Colors = 64);

        [DispId(47), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        bool Resize([In] int X, [In] int Y);

        /// <summary>
        /// Animation, Brush, Effect, Pen and Font share one shape: a Mode string and a Value
        /// string, both passed through unchanged for the server to interpret.
        /// </summary>
        [DispId(141), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        bool Animation([In, MarshalAs(UnmanagedType.BStr)] string Mode, [In, MarshalAs(UnmanagedType.BStr)] string Value);

        [DispId(142), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        bool Brush([In, MarshalAs(UnmanagedType.BStr)] string Mode, [In, MarshalAs(UnmanagedType.BStr)] string Value);

        [DispId(143), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        bool Effect([In, MarshalAs(UnmanagedType.BStr)] string Mode, [In, MarshalAs(UnmanagedType.BStr)] string Value);

        [DispId(146), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        bool LoadImage([In, MarshalAs(UnmanagedType.BStr)] string FileName);

        [DispId(147), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        bool Pen([In, MarshalAs(UnmanagedType.BStr)] string Mode, [In, MarshalAs(UnmanagedType.BStr)] string Value);

        [DispId(148), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        bool Font([In, MarshalAs(UnmanagedType.BStr)] string Mode, [In, MarshalAs(UnmanagedType.BStr)] string Value);

        [DispId(149), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        bool TextOutCenter([In] int Left, [In] int Top, [In] int Right, [In] int Bottom, [In, MarshalAs(UnmanagedType.BStr)] string Text, [In] bool Transparent, [In] bool Ellipse);
        /// <summary>
        /// Each property becomes a getter slot followed by a setter slot after the methods above,
        /// so these too must keep their order to match the server's vtable.
        /// </summary>
        int Border { get; set; }
        int ImageHeight { get; set; }
        int ImageWidth { get; set; }
        int hSpace { get; set; }
        int vSpace { get; set; }
        string Description { get; set; }
        string Value { get; set; }
        bool SaveAsGifs { get; set; }
    }

    /// <summary>
    /// This interface declares only the four shared block members, under its own Guid.
    /// </summary>
    [ComImport, TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable), Guid("E57E69E5-37A7-11D4-B269-0050DA36164A"), DefaultMember("Name")]
    public interface IeWareGridColBlock : IeWareBlock
    {
        [DispId(1), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string Execute([In, Optional, MarshalAs(UnmanagedType.Struct)] object Arg);

        [DispId(233), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        bool Validate();

        [DispId(-4), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalType = "System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=2.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")]
        System.Collections.IEnumerator GetEnumerator();

        [DispId(588), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string LockData([In, Optional, MarshalAs(UnmanagedType.Struct)] object Arg);
    }

    /// <summary>
    /// This interface does not derive from IeWareBlock and has no default member, so it exposes
    /// only the one call below.
    /// </summary>
    [ComImport, TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable), Guid("65FC2C60-CED2-4CA2-9FC6-8F54F4176FCE")]
    public interface IeWareInsertRecord
    {
        /// <summary>
        /// The four parameters are plain BSTR strings in fixed positions, and the result is
        /// returned as a string. What each position means is decided by the server.
        /// </summary>
        [DispId(2), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string InsertRecord([In, MarshalAs(UnmanagedType.BStr)] string Param1, [In, MarshalAs(UnmanagedType.BStr)] string Param2, [In, MarshalAs(UnmanagedType.BStr)] string Param3, [In, MarshalAs(UnmanagedType.BStr)] string Param4);
    }

    /// <summary>
    /// This script-helper interface stands alone, with three dispatch members at DispIds 6, 7 and
    /// 8.
    /// </summary>
    [ComImport, Guid("E1998B51-072F-406E-B401-16E2CB392C5F"), TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable)]
    public interface IeWareInternalScript
    {
        /// <summary>
        /// LogMessage returns nothing. A failing HRESULT from the server still surfaces as an
        /// exception.
        /// </summary>
        [DispId(6), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void LogMessage([In, MarshalAs(UnmanagedType.BStr)] string Message, [In] int LogLevel);

        /// <summary>
        /// This is declared as a SpecialName accessor method, not a C# property, because Item and
        /// Index make it a parameterized COM property that C# cannot express as a named property.
        /// Callers invoke get_FormValues directly, and leaving out Index passes 0.
        /// </summary>
        [DispId(7), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), SpecialName]
        [return: MarshalAs(UnmanagedType.BStr)]
        string get_FormValues([In, MarshalAs(UnmanagedType.BStr)] string Item, [In, Optional] int Index);

        /// <summary>
        /// Both arguments and the result are BSTR strings passed through unchanged.
        /// </summary>
        [DispId(8), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string GetTrans([In, MarshalAs(UnmanagedType.BStr)] string vFamily, [In, MarshalAs(UnmanagedType.BStr)] string vCaption);
    }

    /// <summary>
    /// Like the grid column block, this adds nothing beyond the four shared members. It differs
    /// only by its Guid.
    /// </summary>
    [ComImport, TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable), Guid("FB0DCCE1-0F83-11D4-817E-005004F658FC"), DefaultMember("Name")]
    public interface IeWareKBBlock : IeWareBlock
    {
        [DispId(1), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string Execute([In, Optional, MarshalAs(UnmanagedType.Struct)] object Arg);

        [DispId(233), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        bool Validate();

        [DispId(-4), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalType = "System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=2.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")]
        System.Collections.IEnumerator GetEnumerator();

        [DispId(588), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string LockData([In, Optional, MarshalAs(UnmanagedType.Struct)] object Arg);
    }

    /// <summary>
    /// This interface derives from IeWareBlockContainer and, unlike the other block interfaces, has
    /// no DefaultMember.
    /// </summary>
    [ComImport, Guid("9DAE26E5-0229-4C41-B71F-911C717B6485"), TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable)]
    public interface IeWareListBlock : IeWareBlockContainer
    {
        [DispId(1), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string Execute([In, Optional, MarshalAs(UnmanagedType.Struct)] object Arg);

        [DispId(233), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        bool Validate();

        [DispId(-4), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalType = "System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=2.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")]
        System.Collections.IEnumerator GetEnumerator();

        [DispId(588), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string LockData([In, Optional, MarshalAs(UnmanagedType.Struct)] object Arg);

        /// <summary>
        /// NewBlock is sent as a VARIANT, so it can carry whatever value the server accepts. When
        /// Position is omitted, callers pass -1. The returned block is typed as IeWareBlock; cast
        /// it to a specific block interface to reach its members.
        /// </summary>
        [DispId(521), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.Interface)]
        IeWareBlock AddBlock([In, MarshalAs(UnmanagedType.Struct)] object NewBlock, [In] int Position = -1);

        /// <summary>
        /// The result is typed only as IeWareBlock. Getting, say, graphic calls requires a further
        /// cast, which performs a QueryInterface and throws if the block does not support that
        /// interface.
        /// </summary>
        [DispId(522), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.Interface)]
        IeWareBlock GetBlock([In, MarshalAs(UnmanagedType.BStr)] string BlockName);

        [DispId(526), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void AddButton([In, MarshalAs(UnmanagedType.BStr)] string ButtonString);

        [DispId(528), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void DeleteBlock([In, MarshalAs(UnmanagedType.BStr)] string BlockName);

        /// <summary>
        /// When omitted, Position is -1 and AllowOrderBy is false. The column returned is typed as
        /// valbeRenGridColBlock, as declared.
        /// </summary>
        [DispId(7), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.Interface)]
        valbeRenGridColBlock AddGridCol([In, MarshalAs(UnmanagedType.BStr)] string ColName, [In] int Position = -1, [In] bool AllowOrderBy = false);

        [DispId(8), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.Interface)]
        valbeRenGridColBlock GetGridCol([In, MarshalAs(UnmanagedType.BStr)] string ColName);

        /// <summary>
        /// DeleteGridCol returns nothing, so a failure shows up only as an exception from a failing
        /// HRESULT.
        /// </summary>
        [DispId(9), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void DeleteGridCol([In, MarshalAs(UnmanagedType.BStr)] string ColName);
    }

    /// <summary>
    /// This adds scroll-range, speed and text-style properties after the four shared members.
    /// </summary>
    [ComImport, Guid("3BE1A421-FE45-11D3-8161-005004F658FC"), TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable), DefaultMember("Name")]
    public interface IeWareMarqueeBlock : IeWareBlock
    {
        [DispId(1), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string Execute([In, Optional, MarshalAs(UnmanagedType.Struct)] object Arg);

        [DispId(233), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        bool Validate();

        [DispId(-4), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalType = "System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=2.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")]
        System.Collections.IEnumerator GetEnumerator();

        [DispId(588), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string LockData([In, Optional, MarshalAs(UnmanagedType.Struct)] object Arg);
        /// <summary>
        /// These properties follow the methods in vtable order, each as a getter then a setter.
        /// Keep them in this sequence when editing.
        /// </summary>
        int HorizontalMaximum { get; set; }
        int HorizontalMinimum { get; set; }
        int VerticalMaximum { get; set; }
        int VerticalMinimum { get; set; }
        int ScrollSpeed { get; set; }
        string NewsFamily { get; set; }
        string StyleSheet { get; set; }
        string Title { get; set; }
    }
}

#pragma warning restore 1591
