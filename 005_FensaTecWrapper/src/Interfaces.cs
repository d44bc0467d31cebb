/*
 * Declares managed views of COM dual interfaces for a family of blocks, so .NET code can call a
 * COM component through runtime callable wrappers. Each interface is identified by its Guid.
 * Early-bound calls go through the vtable slot fixed by the order in which members are declared,
 * and the DispId values serve late-bound IDispatch callers. IeWareBlock holds the shared members,
 * and each derived interface restates Execute, Validate, GetEnumerator and LockData ahead of its
 * own members, because a ComImport interface does not lay out inherited members in its own vtable.
 * Blocks returned by IeWareBlockContainer.GetBlock or AddBlock come back as IeWareBlock and can be
 * cast to a derived interface, which queries the COM object.
 */
namespace FensaTec.Wrapper
{
    using System;
    using System.Collections;
    using System.Reflection;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    /// <summary>
    /// TypeLibType 0x1040 combines the FDual and FDispatchable flags, so the interface can be
    /// called both by vtable and through IDispatch. No InterfaceType attribute overrides the dual
    /// default, so managed calls bind by slot, and slots follow declaration order after the
    /// IDispatch methods. Reordering, inserting or removing a member shifts every later slot and
    /// sends calls to a different native method.
    /// </summary>
    [ComImport, DefaultMember("Name"), Guid("62359B28-37D1-4853-89D4-3AD070E45059"), TypeLibType((short) 0x1040)]
    public interface IeWareBlock : IEnumerable
    {
        /// <summary>
        /// Arg is marshalled as a VARIANT and may be omitted; when a C# caller leaves it out, the
        /// compiler passes Type.Missing, which reaches COM as a missing-parameter VARIANT. The
        /// returned BSTR is converted to a managed string, and the marshaler releases the native
        /// buffer.
        /// </summary>
        [DispId(1)]
        [return: MarshalAs(UnmanagedType.BStr)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        string Execute([Optional, In, MarshalAs(UnmanagedType.Struct)] object Arg);

        /// <summary>
        /// A bool with no MarshalAs in a COM interface marshals as VARIANT_BOOL, where 0 reads as
        /// false and VARIANT_TRUE (-1) as true.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(0xe9)]
        bool Validate();

        /// <summary>
        /// DispId -4 is DISPID_NEWENUM, the standard id for a COM collection's enumerator. The
        /// native method hands back IEnumVARIANT, and EnumeratorToEnumVariantMarshaler wraps it as
        /// an IEnumerator, which lets foreach walk a block through the IEnumerable base.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(-4)]
        [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalType="System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=2.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")]
        IEnumerator GetEnumerator();
        
        /// <summary>
        /// DispId 0x24c is repeated unchanged in every derived interface, as are 1, 0xe9 and -4, so
        /// a late-bound call reaches the same member whichever interface the caller holds.
        /// </summary>
        [DispId(0x24c)]
        [return: MarshalAs(UnmanagedType.BStr)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        string LockData([Optional, In, MarshalAs(UnmanagedType.Struct)] object Arg);
        /// <summary>
        /// As the last member, DisplayForm takes the final two slots of this interface, getter then
        /// setter as written; it has no DispId attribute.
        /// </summary>
        bool DisplayForm { get; set; }
    }

    /// <summary>
    /// The four IeWareBlock methods are restated first, in the base's order and with its DispIds,
    /// so they occupy the first slots after IDispatch before the container operations. C# treats
    /// each restated member as hiding the inherited one.
    /// </summary>
    [ComImport, TypeLibType((short)0x1040), Guid("C6D16ED7-0619-11D4-B22A-0050DA36164A")]
    public interface IeWareBlockContainer : IeWareBlock
    {
        [return: MarshalAs(UnmanagedType.BStr)]
        [DispId(1)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        string Execute([Optional, In, MarshalAs(UnmanagedType.Struct)] object Arg);
        
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(0xe9)]
        bool Validate();

        [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalType="System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=2.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(-4)]
        IEnumerator GetEnumerator();

        [DispId(0x24c)]
        [return: MarshalAs(UnmanagedType.BStr)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        string LockData([Optional, In, MarshalAs(UnmanagedType.Struct)] object Arg);
        
        /// <summary>
        /// NewBlock is sent as a VARIANT rather than a typed interface, and the added block comes
        /// back wrapped as IeWareBlock. A C# caller who omits Position sends -1, because the
        /// default is compiled into the call site.
        /// </summary>
        [DispId(0x209)]
        [return: MarshalAs(UnmanagedType.Interface)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        IeWareBlock AddBlock([In, MarshalAs(UnmanagedType.Struct)] object NewBlock, [In] int Position = -1);
        
        /// <summary>
        /// The lookup is by name, and the result is typed only as IeWareBlock. To reach chart or
        /// content members, the caller casts it, which issues QueryInterface and throws
        /// InvalidCastException if the COM object lacks that interface.
        /// </summary>
        [DispId(0x20a)]
        [return: MarshalAs(UnmanagedType.Interface)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        IeWareBlock GetBlock([In, MarshalAs(UnmanagedType.BStr)] string BlockName);
        
        /// <summary>
        /// AddButton and DeleteBlock return void, so a failure surfaces only as a failing HRESULT,
        /// which the interop layer raises as a COMException or a mapped exception.
        /// </summary>
        [DispId(0x20e)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void AddButton([In, MarshalAs(UnmanagedType.BStr)] string ButtonString);
        
        [DispId(0x210)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void DeleteBlock([In, MarshalAs(UnmanagedType.BStr)] string BlockName);
    }

    /// <summary>
    /// Only the base methods are restated here, which keeps their slot order. Holding this
    /// interface adds no new callable member, but a cast to it checks that the COM object supports
    /// this Guid.
    /// </summary>
    [ComImport, Guid("5388D1F9-D007-4B78-B1B9-174666AD50E1"), TypeLibType((short) 0x1040), DefaultMember("Name")]
    public interface IeWareCalendarBlock : IeWareBlock
    {
        [return: MarshalAs(UnmanagedType.BStr)]
        [DispId(1)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        string Execute([Optional, In, MarshalAs(UnmanagedType.Struct)] object Arg);
        
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(0xe9)]
        bool Validate();
        
        [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalType="System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=2.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")]
        [DispId(-4)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        IEnumerator GetEnumerator();
        
        [DispId(0x24c)]
        [return: MarshalAs(UnmanagedType.BStr)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        string LockData([Optional, In, MarshalAs(UnmanagedType.Struct)] object Arg);
    }

    /// <summary>
    /// The vtable layout follows the order below: the restated base methods, then the drawing
    /// calls, then the chart calls, then the properties. The DispIds run in their own numbering and
    /// need not match slot positions, so moving a member changes its slot even though its DispId
    /// stays the same.
    /// </summary>
    [ComImport, DefaultMember("Name"), TypeLibType((short) 0x1040), Guid("5BF5ACC5-0498-11D4-91A8-005004A840A5")]
    public interface IeWareChartGraphicBlock : IeWareGraphicBlock
    {
        [return: MarshalAs(UnmanagedType.BStr)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1)]
        string Execute([Optional, In, MarshalAs(UnmanagedType.Struct)] object Arg);
        
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(0xe9)]
        bool Validate();
        
        [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalType="System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=2.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")]
        [DispId(-4)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        IEnumerator GetEnumerator();
        
        [DispId(0x24c)]
        [return: MarshalAs(UnmanagedType.BStr)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        string LockData([Optional, In, MarshalAs(UnmanagedType.Struct)] object Arg);
        
        /// <summary>
        /// The file and drawing members take BSTR paths or plain int coordinates and report their
        /// outcome as a VARIANT_BOOL, which arrives as bool.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(0x14)]
        bool LoadBMP([In, MarshalAs(UnmanagedType.BStr)] string vFileName);
        
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(0x15)]
        bool LoadJPG([In, MarshalAs(UnmanagedType.BStr)] string vFileName);
        
        [DispId(0x16)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        bool Grayscale();
        
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(0x17)]
        bool Rotate([In] int angle);
        
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(0x18)]
        bool FlipHoriz();
        
        [DispId(0x19)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        bool FlipVert();
        
        [DispId(0x1a)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        bool RoundRect([In] int X1, [In] int Y1, [In] int X2, [In] int Y2, [In] int X3, [In] int Y3);
        
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(0x1b)]
        bool PieShape([In] int X1, [In] int Y1, [In] int X2, [In] int Y2, [In] int X3, [In] int Y3, [In] int X4, [In] int Y4);
        
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(0x1c)]
        bool Chord([In] int X1, [In] int Y1, [In] int X2, [In] int Y2, [In] int X3, [In] int Y3, [In] int X4, [In] int Y4);
        
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(0x1d)]
        bool Ellipse([In] int X1, [In] int Y1, [In] int X2, [In] int Y2);
        
        [DispId(30)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        bool Arc([In] int X1, [In] int Y1, [In] int X2, [In] int Y2, [In] int X3, [In] int Y3, [In] int X4, [In] int Y4);
        
        [DispId(0x1f)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        bool FontSize([In] int Size);
        
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(0x20)]
        bool PenWidth([In] int Width);
        
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(0x21)]
        bool Rectangle([In] int X1, [In] int Y1, [In] int X2, [In] int Y2);

        [DispId(0x22)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        bool TextOut([In] int X, [In] int Y, [In, MarshalAs(UnmanagedType.BStr)] string Text, [In, DefaultParameterValue(true)] bool Transparent);
        
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(0x23)]
        bool MoveTo([In] int X, [In] int Y);
        
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(0x24)]
        bool LineTo([In] int X, [In] int Y);
        
        [DispId(0x25)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        bool SaveAsJPG([In, MarshalAs(UnmanagedType.BStr)] string destFilename);
        
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(0x26)]
        bool SaveAsWBMP([In, MarshalAs(UnmanagedType.BStr)] string destFilename);
        
        /// <summary>
        /// Script returns an int rather than a bool, so its result cannot be read as the success
        /// flag the neighbouring members return.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(0x27)]
        int Script([In, MarshalAs(UnmanagedType.BStr)] string Text);
        
        /// <summary>
        /// When Save is omitted, false is compiled into the caller, so UpdateValue() and
        /// UpdateValue(false) send the same value.
        /// </summary>
        [DispId(40)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        bool UpdateValue([In] bool Save = false);
        
        [DispId(0x2b)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        bool FontColor([In, MarshalAs(UnmanagedType.BStr)] string Color);
        
        [DispId(0x2c)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        bool PenColor([In, MarshalAs(UnmanagedType.BStr)] string Color);
        
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(0x2d)]
        bool Monochrome([In] bool State);
        
        /// <summary>
        /// A caller who omits Colors sends 0x40, which is 64. The start color, end color and
        /// direction travel as BSTR strings.
        /// </summary>
        [DispId(0x2e)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        bool GradientFill([In, MarshalAs(UnmanagedType.BStr)] string StartColor, [In, MarshalAs(UnmanagedType.BStr)] string EndColor, [In, MarshalAs(UnmanagedType.BStr)] string Direction, [In] int Colors = 0x40);
        
        [DispId(0x2f)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        bool Resize([In] int X, [In] int Y);
        
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(0x8d)]
        bool Animation([In, MarshalAs(UnmanagedType.BStr)] string Mode, [In, MarshalAs(UnmanagedType.BStr)] string Value);
        
        [DispId(0x8e)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        bool Brush([In, MarshalAs(UnmanagedType.BStr)] string Mode, [In, MarshalAs(UnmanagedType.BStr)] string Value);
        
        [DispId(0x8f)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        bool Effect([In, MarshalAs(UnmanagedType.BStr)] string Mode, [In, MarshalAs(UnmanagedType.BStr)] string Value);
        
        [DispId(0x92)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        bool LoadImage([In, MarshalAs(UnmanagedType.BStr)] string FileName);
        
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(0x93)]
        bool Pen([In, MarshalAs(UnmanagedType.BStr)] string Mode, [In, MarshalAs(UnmanagedType.BStr)] string Value);
        
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(0x94)]
        bool Font([In, MarshalAs(UnmanagedType.BStr)] string Mode, [In, MarshalAs(UnmanagedType.BStr)] string Value);
        
        [DispId(0x95)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        bool TextOutCenter([In] int Left, [In] int Top, [In] int Right, [In] int Bottom, [In, MarshalAs(UnmanagedType.BStr)] string Text, [In] bool Transparent, [In] bool Ellipse);
        
        /// <summary>
        /// Make3d, ShowLegend, ShowAxis and ShowMarks give C# callers defaults of 100 and true, so
        /// the common call needs no argument, yet the value is still sent explicitly across the
        /// interop boundary.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(13)]
        bool Make3d([In] int Percentage = 100);
        
        [DispId(14)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        bool Make2d();
        
        [DispId(15)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        bool ShowLegend([In] bool State = true);
        
        [DispId(0x10)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        bool ShowAxis([In] bool State = true);
        
        [DispId(0x11)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        bool ShowMarks([In] bool State = true);
        
        [DispId(0x13)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        bool BackImage([In, MarshalAs(UnmanagedType.BStr)] string vFileName = "");
        
        [DispId(0x2a)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        bool Stylename([In, MarshalAs(UnmanagedType.BStr)] string Text);
        
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(0x31)]
        bool BackGradient([In] bool Visible, [In, MarshalAs(UnmanagedType.BStr)] string StartColor, [In, MarshalAs(UnmanagedType.BStr)] string EndColor);
        
        [DispId(0x68)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        bool MoveLegend([In, MarshalAs(UnmanagedType.BStr)] string Text);
        
        [DispId(5)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        bool ApplyBarStyle([In, MarshalAs(UnmanagedType.BStr)] string Command);
        
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(4)]
        bool ChartTitle([In, MarshalAs(UnmanagedType.BStr)] string Text);
        
        /// <summary>
        /// Values travels as a single BSTR, and MakeNull as a VARIANT_BOOL.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(0x99)]
        bool ManualChartEntry([In, MarshalAs(UnmanagedType.BStr)] string Values, [In] bool MakeNull);
        /// <summary>
        /// The properties follow every method, so each adds a getter slot and then a setter slot at
        /// the end of the vtable, in the order listed. Adding a method above them, or reordering
        /// them, shifts all of these slots. None has a DispId attribute.
        /// </summary>
        int BarWidthPerc { get; set; }
        int MaxX { get; set; }
        int MaxY { get; set; }
        int MinX { get; set; }
        int MinY { get; set; }
        /// <summary>
        /// The string properties have no MarshalAs, and a string in a COM interface defaults to
        /// BSTR, which matches the explicit BStr used on the methods. The bool properties likewise
        /// default to VARIANT_BOOL.
        /// </summary>
        string DateTimeFormat { get; set; }
        string LabelX { get; set; }
        string LabelY { get; set; }
        string SQLText { get; set; }
        string XLProp { get; set; }
        string YProp { get; set; }
        string XProp { get; set; }
        bool DifferentColors { get; set; }
        bool LegendOnly { get; set; }
    }

    /// <summary>
    /// Like IeWareCalendarBlock, this interface declares only the restated base methods, so casting
    /// a block to it serves to confirm the COM object supports this Guid.
    /// </summary>
    [ComImport, Guid("809F43F1-0ACE-11D4-8177-005004F658FC"), DefaultMember("Name"), TypeLibType((short) 0x1040)]
    public interface IeWareContentBlock : IeWareBlock
    {
        /// <summary>
        /// This declaration hides IeWareBlock.Execute, so a call through an IeWareContentBlock
        /// reference binds to this interface's own slot, not to the base interface's.
        /// </summary>
        [DispId(1)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string Execute([Optional, In, MarshalAs(UnmanagedType.Struct)] object Arg);
        
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(0xe9)]
        bool Validate();
        
        [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalType="System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=2.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(-4)]
        IEnumerator GetEnumerator();
        
        [DispId(0x24c)]
        [return: MarshalAs(UnmanagedType.BStr)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        string LockData([Optional, In, MarshalAs(UnmanagedType.Struct)] object Arg);
    }
}
