/*
 * Declares runtime-callable wrappers for four COM coclasses: a block container, a content block, a
 * calendar block and a chart/graphic block. Each class is marked ComImport and has no managed
 * body, so creating one with new asks COM to build the object whose CLSID is the class's Guid.
 * Each call goes out by the DispId on its member, with strings passed as BSTRs and object
 * arguments as VARIANTs. The four classes share Execute, Validate, LockData, GetEnumerator and
 * DisplayForm under matching DispIds. The chart class adds drawing, image and chart-setting
 * members.
 */
namespace FensaTec.Wrapper
{
    using System;
    using System.Collections;
    using System.Reflection;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;
    using System.Runtime.InteropServices.CustomMarshalers;

    /// <summary>
    /// TypeLibType value 2 is the FCanCreate flag, which is what lets managed code instantiate this
    /// class directly. ClassInterfaceType.None means the runtime generates no class interface of
    /// its own, so callers reach the object only through the interfaces listed on the class. The
    /// Guid is the CLSID handed to COM at creation, and changing it binds the wrapper to a
    /// different component.
    /// </summary>
    [Guid("C6D16ED9-0619-11D4-B22A-0050DA36164A"), TypeLibType((short) 2), ClassInterface(ClassInterfaceType.None)]
    [ComImport]
    public class valbeRenBlockContainerClass : IeWareBlockContainer, valbeRenBlockContainer
    {
        /// <summary>
        /// DispId 1 is used for Execute in every class here, so late-bound callers reach the same
        /// member on any block type. An omitted Arg is sent as Type.Missing in a VARIANT rather
        /// than as null, and the reply comes back as a BSTR.
        /// </summary>
        [DispId(1), MethodImpl(MethodImplOptions.InternalCall)][return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string Execute([In, Optional, MarshalAs(UnmanagedType.Struct)] object Arg);
        /// <summary>
        /// DispId 233 is the same number as the 0xe9 written on the other classes' Validate, just
        /// in decimal, so all four share one dispatch slot.
        /// </summary>
        [DispId(233), MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern bool Validate();
        /// <summary>
        /// DispId -4 is the standard DISPID_NEWENUM slot. The custom marshaler turns the returned
        /// IEnumVARIANT into an IEnumerator, which is what lets C# foreach walk the container's
        /// items. Each MoveNext crosses into COM, and items arrive as boxed VARIANT contents.
        /// </summary>
        [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalCookie="", MarshalType="System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=2.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")][MethodImpl(MethodImplOptions.InternalCall), DispId(-4)]
        public virtual extern IEnumerator GetEnumerator();
        /// <summary>
        /// LockData shares DispId 0x24c with the other classes and takes the same optional VARIANT
        /// argument as Execute, returning a BSTR.
        /// </summary>
        [return: MarshalAs(UnmanagedType.BStr)][DispId(0x24c), MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern string LockData([In, Optional, MarshalAs(UnmanagedType.Struct)] object Arg);
        /// <summary>
        /// The new block travels as a VARIANT and the result is marshaled as an interface pointer
        /// typed IeWareBlock. The Position default of -1 is compiled into each caller's call site,
        /// so changing it here only affects code built afterwards.
        /// </summary>
        [return: MarshalAs(UnmanagedType.Interface)][DispId(0x209), MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern IeWareBlock AddBlock([In, MarshalAs(UnmanagedType.Struct)] object NewBlock, [In] int Position = -1);
        /// <summary>
        /// The lookup key crosses as a BSTR, and the result is marshaled as an IeWareBlock
        /// interface pointer.
        /// </summary>
        [return: MarshalAs(UnmanagedType.Interface)][MethodImpl(MethodImplOptions.InternalCall), DispId(0x20a)]
        public virtual extern IeWareBlock GetBlock([MarshalAs(UnmanagedType.BStr), In] string BlockName);
        /// <summary>
        /// AddButton returns nothing, so the only way a failure on the COM side reaches managed
        /// code is as an exception.
        /// </summary>
        [DispId(0x20e), MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void AddButton([MarshalAs(UnmanagedType.BStr), In] string ButtonString);
        /// <summary>
        /// DeleteBlock takes the block's name as a BSTR, the same kind of key GetBlock uses, and
        /// returns nothing.
        /// </summary>
        [DispId(0x210), MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void DeleteBlock([MarshalAs(UnmanagedType.BStr), In] string BlockName);
        /// <summary>
        /// The extern accessors carry no managed body; the runtime supplies them from the COM
        /// interfaces this class implements.
        /// </summary>
        public virtual extern bool DisplayForm { get; set; }
    }

    /// <summary>
    /// DefaultMember("Name") marks Name as the member that reflection-based and late-bound callers
    /// use when no member name is given. The Guid, creation flag and class-interface settings work
    /// as on the container class.
    /// </summary>
    [ComImport, Guid("809F43F3-0ACE-11D4-8177-005004F658FC"), TypeLibType((short) 2), ClassInterface(ClassInterfaceType.None), DefaultMember("Name")]
    public class valbeRenContentBlockClass : IeWareContentBlock, valbeRenContentBlock
    {
        /// <summary>
        /// Execute shares DispId 1 with the container, and the Arg and return marshaling match it
        /// exactly.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(1)][return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string Execute([In, Optional, MarshalAs(UnmanagedType.Struct)] object Arg);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0xe9)]
        public virtual extern bool Validate();
        /// <summary>
        /// Same enumerator marshaling as the container, so foreach works on a content block too.
        /// </summary>
        [DispId(-4)][return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalCookie="", MarshalType="System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=2.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")][MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern IEnumerator GetEnumerator();
        /// <summary>
        /// LockData uses the same DispId 0x24c and VARIANT-in, BSTR-out shape as on the container.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)][return: MarshalAs(UnmanagedType.BStr)][DispId(0x24c)]
        public virtual extern string LockData([In, Optional, MarshalAs(UnmanagedType.Struct)] object Arg);
        /// <summary>
        /// Only DisplayForm is declared here as a property; everything else goes through the shared
        /// methods above.
        /// </summary>
        public virtual extern bool DisplayForm { get; set; }
    }

    /// <summary>
    /// Shares the same member set and DispIds as the content block and differs only in CLSID and in
    /// the interfaces it lists, so code written against one shape works on both.
    /// </summary>
    [ComImport, Guid("904855E9-71CF-4CAF-B931-54AB328F4AA5"), TypeLibType((short) 2), ClassInterface(ClassInterfaceType.None), DefaultMember("Name")]
    public class valbeRenCalendarBlockClass : IeWareCalendarBlock, valbeRenCalendarBlock
    {
        /// <summary>
        /// Execute keeps DispId 1 here as well, with the same optional VARIANT argument and BSTR
        /// result.
        /// </summary>
        [DispId(1)][return: MarshalAs(UnmanagedType.BStr)][MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern string Execute([In, Optional, MarshalAs(UnmanagedType.Struct)] object Arg);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0xe9)]
        public virtual extern bool Validate();
        /// <summary>
        /// Same enumerator marshaling as the other blocks, so foreach also works on a calendar
        /// block.
        /// </summary>
        [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalCookie="", MarshalType="System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=2.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")][DispId(-4), MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern IEnumerator GetEnumerator();
        [DispId(0x24c)][return: MarshalAs(UnmanagedType.BStr)][MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern string LockData([In, Optional, MarshalAs(UnmanagedType.Struct)] object Arg);
        public virtual extern bool DisplayForm { get; set; }
    }

    /// <summary>
    /// The chart/graphic wrapper exposes the shared block members plus drawing, image and
    /// chart-configuration calls. Most of them return a bool from the COM side instead of throwing,
    /// so callers must check the return value to notice a rejected operation.
    /// </summary>
    [ComImport, TypeLibType((short) 2), DefaultMember("Name"), Guid("5BF5ACC7-0498-11D4-91A8-005004A840A5"), ClassInterface(ClassInterfaceType.None)]
    public class valbeRenChartGraphicBlockClass : IeWareChartGraphicBlock, valbeRenChartGraphicBlock
    {
        [DispId(1), MethodImpl(MethodImplOptions.InternalCall)][return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string Execute([In, Optional, MarshalAs(UnmanagedType.Struct)] object Arg);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0xe9)]
        public virtual extern bool Validate();
        [MethodImpl(MethodImplOptions.InternalCall), DispId(-4)][return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalCookie="", MarshalType="System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=2.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")]
        public virtual extern IEnumerator GetEnumerator();
        [DispId(0x24c)][return: MarshalAs(UnmanagedType.BStr)][MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern string LockData([In, Optional, MarshalAs(UnmanagedType.Struct)] object Arg);
        /// <summary>
        /// The file path goes across as a BSTR and is opened by the COM component, so a relative
        /// path is resolved against that component's working directory.
        /// </summary>
        [DispId(20), MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern bool LoadBMP([MarshalAs(UnmanagedType.BStr), In] string vFileName);
        [DispId(0x15), MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern bool LoadJPG([MarshalAs(UnmanagedType.BStr), In] string vFileName);
        /// <summary>
        /// Grayscale, like the flip and rotate calls below, takes no path or colour string and only
        /// reports success through its bool result.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x16)]
        public virtual extern bool Grayscale();
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x17)]
        public virtual extern bool Rotate([In] int angle);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x18)]
        public virtual extern bool FlipHoriz();
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x19)]
        public virtual extern bool FlipVert();
        /// <summary>
        /// The coordinates are passed through unchanged as 32-bit ints; any limits on them are
        /// enforced only by the COM side.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x1a)]
        public virtual extern bool RoundRect([In] int X1, [In] int Y1, [In] int X2, [In] int Y2, [In] int X3, [In] int Y3);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x1b)]
        public virtual extern bool PieShape([In] int X1, [In] int Y1, [In] int X2, [In] int Y2, [In] int X3, [In] int Y3, [In] int X4, [In] int Y4);
        [DispId(0x1c), MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern bool Chord([In] int X1, [In] int Y1, [In] int X2, [In] int Y2, [In] int X3, [In] int Y3, [In] int X4, [In] int Y4);
        [DispId(0x1d), MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern bool Ellipse([In] int X1, [In] int Y1, [In] int X2, [In] int Y2);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(30)]
        public virtual extern bool Arc([In] int X1, [In] int Y1, [In] int X2, [In] int Y2, [In] int X3, [In] int Y3, [In] int X4, [In] int Y4);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x1f)]
        public virtual extern bool FontSize([In] int Size);
        [DispId(0x20), MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern bool PenWidth([In] int Width);
        [DispId(0x21), MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern bool Rectangle([In] int X1, [In] int Y1, [In] int X2, [In] int Y2);
        /// <summary>
        /// DefaultParameterValue(true) records a default for Transparent in the metadata.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x22)]
        public virtual extern bool TextOut([In] int X, [In] int Y, [MarshalAs(UnmanagedType.BStr), In] string Text, [In, DefaultParameterValue(true)] bool Transparent);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x23)]
        public virtual extern bool MoveTo([In] int X, [In] int Y);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x24)]
        public virtual extern bool LineTo([In] int X, [In] int Y);
        /// <summary>
        /// The destination path crosses as a BSTR and the bool result is the only report of whether
        /// the save went through.
        /// </summary>
        [DispId(0x25), MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern bool SaveAsJPG([MarshalAs(UnmanagedType.BStr), In] string destFilename);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x26)]
        public virtual extern bool SaveAsWBMP([MarshalAs(UnmanagedType.BStr), In] string destFilename);
        /// <summary>
        /// Script is the only drawing member here whose result is an int rather than a bool.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x27)]
        public virtual extern int Script([In, MarshalAs(UnmanagedType.BStr)] string Text);
        /// <summary>
        /// If the caller leaves out Save, the call site passes false for it.
        /// </summary>
        [DispId(40), MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern bool UpdateValue([In] bool Save = false);
        [DispId(0x2b), MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern bool FontColor([MarshalAs(UnmanagedType.BStr), In] string Color);
        [DispId(0x2c), MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern bool PenColor([MarshalAs(UnmanagedType.BStr), In] string Color);
        [DispId(0x2d), MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern bool Monochrome([In] bool State);
        /// <summary>
        /// Three colour and direction strings travel as BSTRs. Colors defaults to 0x40, which is
        /// 64, so a call that supplies only the three strings sends 64.
        /// </summary>
        [DispId(0x2e), MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern bool GradientFill([MarshalAs(UnmanagedType.BStr), In] string StartColor, [In, MarshalAs(UnmanagedType.BStr)] string EndColor, [MarshalAs(UnmanagedType.BStr), In] string Direction, [In] int Colors = 0x40);
        [DispId(0x2f), MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern bool Resize([In] int X, [In] int Y);
        /// <summary>
        /// Animation, Brush, Effect, Pen and Font all share this pattern of two BSTR strings, a
        /// mode and a value, with a bool result.
        /// </summary>
        [DispId(0x8d), MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern bool Animation([MarshalAs(UnmanagedType.BStr), In] string Mode, [In, MarshalAs(UnmanagedType.BStr)] string Value);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x8e)]
        public virtual extern bool Brush([MarshalAs(UnmanagedType.BStr), In] string Mode, [MarshalAs(UnmanagedType.BStr), In] string Value);
        [DispId(0x8f), MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern bool Effect([MarshalAs(UnmanagedType.BStr), In] string Mode, [In, MarshalAs(UnmanagedType.BStr)] string Value);
        [DispId(0x92), MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern bool LoadImage([MarshalAs(UnmanagedType.BStr), In] string FileName);
        [DispId(0x93), MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern bool Pen([MarshalAs(UnmanagedType.BStr), In] string Mode, [In, MarshalAs(UnmanagedType.BStr)] string Value);
        [DispId(0x94), MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern bool Font([MarshalAs(UnmanagedType.BStr), In] string Mode, [MarshalAs(UnmanagedType.BStr), In] string Value);
        /// <summary>
        /// Unlike TextOut, this call gives no defaults, so a caller must supply both bools.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x95)]
        public virtual extern bool TextOutCenter([In] int Left, [In] int Top, [In] int Right, [In] int Bottom, [In, MarshalAs(UnmanagedType.BStr)] string Text, [In] bool Transparent, [In] bool Ellipse);
        /// <summary>
        /// Percentage defaults to 100 when omitted. Make2d, at DispId 14, takes no arguments.
        /// </summary>
        [DispId(13), MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern bool Make3d([In] int Percentage = 100);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(14)]
        public virtual extern bool Make2d();
        /// <summary>
        /// ShowLegend, ShowAxis and ShowMarks all default State to true, so calling one with no
        /// argument turns that element on.
        /// </summary>
        [DispId(15), MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern bool ShowLegend([In] bool State = true);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x10)]
        public virtual extern bool ShowAxis([In] bool State = true);
        [DispId(0x11), MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern bool ShowMarks([In] bool State = true);
        /// <summary>
        /// The default for vFileName is compiled into callers like the other defaults in this
        /// class.
        /// </summary>
        [DispId(0x13), MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern bool BackImage([In, MarshalAs(UnmanagedType.BStr)] string vFileName = "");
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x2a)]
        public virtual extern bool Stylename([In, MarshalAs(UnmanagedType.BStr)] string Text);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x31)]
        public virtual extern bool BackGradient([In] bool Visible, [MarshalAs(UnmanagedType.BStr), In] string StartColor, [MarshalAs(UnmanagedType.BStr), In] string EndColor);
        [DispId(0x68), MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern bool MoveLegend([In, MarshalAs(UnmanagedType.BStr)] string Text);
        [DispId(5), MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern bool ApplyBarStyle([MarshalAs(UnmanagedType.BStr), In] string Command);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(4)]
        public virtual extern bool ChartTitle([MarshalAs(UnmanagedType.BStr), In] string Text);
        /// <summary>
        /// The values travel together as a single BSTR along with the MakeNull flag.
        /// </summary>
        [DispId(0x99), MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern bool ManualChartEntry([In, MarshalAs(UnmanagedType.BStr)] string Values, [In] bool MakeNull);
        /// <summary>
        /// These chart properties have no DispId or InternalCall attributes, unlike the methods
        /// above. Each is still extern, so access goes to the COM object rather than to managed
        /// storage.
        /// </summary>
        public virtual extern bool DisplayForm { get; set; }
        public virtual extern int BarWidthPerc { get; set; }
        public virtual extern string DateTimeFormat { get; set; }
        public virtual extern bool DifferentColors { get; set; }
        public virtual extern string LabelX { get; set; }
        public virtual extern string LabelY { get; set; }
        public virtual extern bool LegendOnly { get; set; }
        /// <summary>
        /// MaxX, MaxY, MinX and MinY are plain ints.
        /// </summary>
        public virtual extern int MaxX { get; set; }
        public virtual extern int MaxY { get; set; }
        public virtual extern int MinX { get; set; }
        public virtual extern int MinY { get; set; }
        /// <summary>
        /// SQLText is held as a string.
        /// </summary>
        public virtual extern string SQLText { get; set; }
        public virtual extern string XLProp { get; set; }
        public virtual extern string XProp { get; set; }
        public virtual extern string YProp { get; set; }
        public virtual extern int Border { get; set; }
        public virtual extern string Description { get; set; }
        /// <summary>
        /// ImageHeight and ImageWidth are ints.
        /// </summary>
        public virtual extern int ImageHeight { get; set; }
        public virtual extern int ImageWidth { get; set; }
        public virtual extern bool SaveAsGifs { get; set; }
        public virtual extern string Value { get; set; }
        public virtual extern int hSpace { get; set; }
        public virtual extern int vSpace { get; set; }
    }
}
