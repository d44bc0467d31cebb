/*
 * Declares managed bindings for COM interfaces that another component implements, so .NET code can
 * call its objects through runtime-callable wrappers. These are image-style methods taking
 * coordinates, colours and file names; query and record methods taking SQL text and field names;
 * and report methods that return generated strings or new child objects. No type holds state or
 * logic. Each call passes through the COM interop layer, which marshals strings as BSTR and object
 * arguments as VARIANT. Each Guid and DispId must match the component's type library, or binding
 * or late-bound dispatch fails.
 */
namespace FensaTec.Wrapper
{
    using System;
    using System.Collections;
    using System.ComponentModel;
    using System.Reflection;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;
    using System.Runtime.InteropServices.CustomMarshalers;
    using System.Security;
    using System.Security.Permissions;

    /// <summary>
    /// TypeLibType 0x1040 combines the dual and dispatchable flags, so the object can be called
    /// through its vtable or through IDispatch. For an imported dual interface, the order of
    /// declarations fixes the vtable slots, so inserting or reordering members sends calls to the
    /// wrong methods. DefaultMember marks "Name" as the member that late-bound callers reach when
    /// they give no member name.
    /// </summary>
    [ComImport, TypeLibType(0x1040), DefaultMember("Name"), Guid("024395C4-275B-11D5-A96A-005004A81B13")]
    public interface IeWarePipelineGraphic : IeWareGraphicBlock
    {
        /// <summary>
        /// Returns the component's result as a BSTR. Arg travels as a VARIANT and is marked
        /// Optional, so callers may leave it out.
        /// </summary>
        [return: MarshalAs(UnmanagedType.BStr)]
        [MethodImpl(MethodImplOptions.InternalCall), DispId(1)]
        string Execute([Optional, In, MarshalAs(UnmanagedType.Struct)] object Arg);

        [MethodImpl(MethodImplOptions.InternalCall), DispId(0xe9)]
        bool Validate();
        /// <summary>
        /// DispId -4 is the standard COM id for a collection's enumerator. The custom marshaler
        /// wraps the returned IEnumVARIANT as an IEnumerator so foreach works, and the empty cookie
        /// passes the marshaler no settings.
        /// </summary>
        [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef=typeof(EnumeratorToEnumVariantMarshaler), MarshalCookie="")]
        [MethodImpl(MethodImplOptions.InternalCall), DispId(-4)]
        IEnumerator GetEnumerator();

        [return: MarshalAs(UnmanagedType.BStr)]
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x24c)]
        string LockData([Optional, In, MarshalAs(UnmanagedType.Struct)] object Arg);
        [DispId(20), MethodImpl(MethodImplOptions.InternalCall)]
        bool LoadBMP([In, MarshalAs(UnmanagedType.BStr)] string vFileName);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x15)]
        bool LoadJPG([In, MarshalAs(UnmanagedType.BStr)] string vFileName);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x16)]
        bool Grayscale();
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x17)]
        bool Rotate([In] int angle);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x18)]
        bool FlipHoriz();
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x19)]
        bool FlipVert();
        /// <summary>
        /// These shape methods take six or eight corner and point coordinates by value. Nothing on
        /// the managed side checks them, so any invalid or reversed box is handled only by the
        /// component, whose bool result is returned unchanged.
        /// </summary>
        [DispId(0x1a), MethodImpl(MethodImplOptions.InternalCall)]
        bool RoundRect([In] int X1, [In] int Y1, [In] int X2, [In] int Y2, [In] int X3, [In] int Y3);
        [DispId(0x1b), MethodImpl(MethodImplOptions.InternalCall)]
        bool PieShape([In] int X1, [In] int Y1, [In] int X2, [In] int Y2, [In] int X3, [In] int Y3, [In] int X4, [In] int Y4);
        [DispId(0x1c), MethodImpl(MethodImplOptions.InternalCall)]
        bool Chord([In] int X1, [In] int Y1, [In] int X2, [In] int Y2, [In] int X3, [In] int Y3, [In] int X4, [In] int Y4);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x1d)]
        bool Ellipse([In] int X1, [In] int Y1, [In] int X2, [In] int Y2);
        [DispId(30), MethodImpl(MethodImplOptions.InternalCall)]
        bool Arc([In] int X1, [In] int Y1, [In] int X2, [In] int Y2, [In] int X3, [In] int Y3, [In] int X4, [In] int Y4);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x1f)]
        bool FontSize([In] int Size);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x20)]
        bool PenWidth([In] int Width);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x21)]
        bool Rectangle([In] int X1, [In] int Y1, [In] int X2, [In] int Y2);
        /// <summary>
        /// The metadata records true as the default for Transparent. Text is marshaled as a BSTR.
        /// </summary>
        [DispId(0x22), MethodImpl(MethodImplOptions.InternalCall)]
        bool TextOut([In] int X, [In] int Y, [In, MarshalAs(UnmanagedType.BStr)] string Text, [In, DefaultParameterValue(true)] bool Transparent);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x23)]
        bool MoveTo([In] int X, [In] int Y);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x24)]
        bool LineTo([In] int X, [In] int Y);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x25)]
        bool SaveAsJPG([In, MarshalAs(UnmanagedType.BStr)] string destFilename);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x26)]
        bool SaveAsWBMP([In, MarshalAs(UnmanagedType.BStr)] string destFilename);
        /// <summary>
        /// Script returns an int, unlike its bool-returning neighbours, so callers must not treat
        /// its result as success or failure.
        /// </summary>
        [DispId(0x27), MethodImpl(MethodImplOptions.InternalCall)]
        int Script([In, MarshalAs(UnmanagedType.BStr)] string Text);
        /// <summary>
        /// Omitting Save passes false.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(40)]
        bool UpdateValue([In] bool Save=false);

        [DispId(0x2b), MethodImpl(MethodImplOptions.InternalCall)]
        bool FontColor([In, MarshalAs(UnmanagedType.BStr)] string Color);
        [DispId(0x2c), MethodImpl(MethodImplOptions.InternalCall)]
        bool PenColor([In, MarshalAs(UnmanagedType.BStr)] string Color);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x2d)]
        bool Monochrome([In] bool State);
        /// <summary>
        /// All three colour and direction settings are passed as strings. Omitting Colors passes
        /// 0x40, which is 64.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x2e)]
        bool GradientFill([In, MarshalAs(UnmanagedType.BStr)] string StartColor, [In, MarshalAs(UnmanagedType.BStr)] string EndColor, [In, MarshalAs(UnmanagedType.BStr)] string Direction, [In] int Colors=0x40);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x2f)]
        bool Resize([In] int X, [In] int Y);
        [DispId(0x8d), MethodImpl(MethodImplOptions.InternalCall)]
        bool Animation([In, MarshalAs(UnmanagedType.BStr)] string Mode, [In, MarshalAs(UnmanagedType.BStr)] string Value);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x8e)]
        bool Brush([In, MarshalAs(UnmanagedType.BStr)] string Mode, [In, MarshalAs(UnmanagedType.BStr)] string Value);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x8f)]
        bool Effect([In, MarshalAs(UnmanagedType.BStr)] string Mode, [In, MarshalAs(UnmanagedType.BStr)] string Value);
        [DispId(0x92), MethodImpl(MethodImplOptions.InternalCall)]
        bool LoadImage([In, MarshalAs(UnmanagedType.BStr)] string FileName);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x93)]
        bool Pen([In, MarshalAs(UnmanagedType.BStr)] string Mode, [In, MarshalAs(UnmanagedType.BStr)] string Value);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x94)]
        bool Font([In, MarshalAs(UnmanagedType.BStr)] string Mode, [In, MarshalAs(UnmanagedType.BStr)] string Value);
        [DispId(0x95), MethodImpl(MethodImplOptions.InternalCall)]
        bool TextOutCenter([In] int Left, [In] int Top, [In] int Right, [In] int Bottom, [In, MarshalAs(UnmanagedType.BStr)] string Text, [In] bool Transparent, [In] bool Ellipse);

        /// <summary>
        /// Returns nothing, so a failed add cannot be detected from the return value. When omitted,
        /// Description and Url pass null and ColourIndex passes 0, because these optional
        /// parameters carry no recorded default.
        /// </summary>
        [DispId(0x65), MethodImpl(MethodImplOptions.InternalCall)]
        void AddPipeEntry([In, MarshalAs(UnmanagedType.BStr)] string Name, [In] int Value, [In, Optional, MarshalAs(UnmanagedType.BStr)] string Description, [In, Optional, MarshalAs(UnmanagedType.BStr)] string Url, [In, Optional] int ColourIndex);
        [DispId(0x66), MethodImpl(MethodImplOptions.InternalCall)]
        bool PipelineStyle([In, MarshalAs(UnmanagedType.BStr)] string Mode, [In, MarshalAs(UnmanagedType.BStr)] string Value);
        [DispId(3), MethodImpl(MethodImplOptions.InternalCall)]
        bool ChooseBackground([In] int Value);
        /// <summary>
        /// These properties have no DispId attribute, so only their position in the interface fixes
        /// their slot. They must stay after the methods above.
        /// </summary>
        string Pipe_Summary { get; set; }
        int Selected { get; set; }
    }

    /// <summary>
    /// The same dual, dispatchable flags apply. Because the interface extends IEnumerable and
    /// redeclares GetEnumerator with the enumerator marshaler, foreach over a query reference
    /// receives items from the component's IEnumVARIANT.
    /// </summary>
    [Guid("EBC5D3C0-E3C8-401C-9D6D-90B8557F23CA"), TypeLibType(0x1040), ComImport]
    public interface IeWareQuery : IEnumerable
    {
        /// <summary>
        /// ExecSql returns an int, while SelectSql returns nothing. Any difference between them is
        /// decided by the component.
        /// </summary>
        [DispId(5), MethodImpl(MethodImplOptions.InternalCall)]
        int ExecSql();
        [MethodImpl(MethodImplOptions.InternalCall), DispId(6)]
        void SelectSql();
        [MethodImpl(MethodImplOptions.InternalCall), DispId(7)]
        void Next();
        [DispId(8), MethodImpl(MethodImplOptions.InternalCall)]
        void Previous();
        [MethodImpl(MethodImplOptions.InternalCall), DispId(-4)]
        [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef=typeof(EnumeratorToEnumVariantMarshaler), MarshalCookie="")]
        IEnumerator GetEnumerator();
        [DispId(10), MethodImpl(MethodImplOptions.InternalCall)]
        void NextRecord();
        /// <summary>
        /// eof is read-only and SQL is write-only, so the SQL text cannot be read back through this
        /// interface. FieldValue returns another COM interface reference from the same component.
        /// </summary>
        bool eof { get; }
        string SQL { set; }
        IeWareFieldValues FieldValue { get; }
    }
    [Guid("B55EDAB3-68F8-44BB-8961-D6F8E9EDD4DC"), TypeLibType(0x1040), ComImport]
    public interface IeWareRecord : IEnumerable
    {
        /// <summary>
        /// Enumeration works the same way as for the query interface, with DispId -4 wrapped by the
        /// enumerator marshaler.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(-4)]
        [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef=typeof(EnumeratorToEnumVariantMarshaler), MarshalCookie="")]
        IEnumerator GetEnumerator();
        [DispId(1), MethodImpl(MethodImplOptions.InternalCall)]
        void NextRecord();
        [DispId(2), MethodImpl(MethodImplOptions.InternalCall)]
        void SaveChanges();
        [DispId(4), MethodImpl(MethodImplOptions.InternalCall)]
        void UpdateFromBlock([In, MarshalAs(UnmanagedType.BStr)] string BlockName);
        /// <summary>
        /// The field is named by a BSTR and its value is returned as a BSTR string. The indexer
        /// below returns the same field as an object marshaled from a VARIANT instead.
        /// </summary>
        [return: MarshalAs(UnmanagedType.BStr)]
        [SpecialName, MethodImpl(MethodImplOptions.InternalCall), DispId(5)]
        string get_ItemAsString([In, MarshalAs(UnmanagedType.BStr)] string FieldName);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(7)]
        void FirstRecord();
        [return: MarshalAs(UnmanagedType.BStr)]
        [DispId(9), MethodImpl(MethodImplOptions.InternalCall)]
        string RecordLock();
        [MethodImpl(MethodImplOptions.InternalCall), DispId(11)]
        void SetUpdateQuery();
        [DispId(14), MethodImpl(MethodImplOptions.InternalCall)]
        void SetWorkflowInfo([In, MarshalAs(UnmanagedType.BStr)] string vWorkflowName, [In, MarshalAs(UnmanagedType.BStr)] string vWorkflowState);
        /// <summary>
        /// DeleteRecord is write-only, so its current setting cannot be read back. IdField,
        /// RecordCount and RecordID are read-only.
        /// </summary>
        bool DeleteRecord { set; }
        bool eof { get; }
        string IdField { get; }
        int RecordCount { get; }
        int RecordID { get; }
        string OrderBy { get; set; }
        /// <summary>
        /// The indexer is keyed by field name and both gets and sets values as object, so the
        /// component decides which value types it accepts.
        /// </summary>
        object this[[In, MarshalAs(UnmanagedType.BStr)] string FieldName] { get; set; }
    }
    /// <summary>
    /// Only one member is declared, with DispId 15, so calls to any other method of this object
    /// must be late-bound.
    /// </summary>
    [Guid("B8446E29-2CB8-11D5-A96E-005004A81B13"), TypeLibType(0x1040), ComImport]
    public interface IeWareReportBlock
    {
        [DispId(15), MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string Execute();
    }
    [ComImport, Guid("F9D6FF21-4F58-11D5-A992-005004A81B13"), TypeLibType(0x1040)]
    public interface IeWareReportChart
    {
        /// <summary>
        /// Both colours are passed as BSTR strings. The component must accept whatever colour
        /// format the caller uses, because nothing here converts or checks it.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(11)]
        void Gradient([In, MarshalAs(UnmanagedType.BStr)] string StartColour, [In, MarshalAs(UnmanagedType.BStr)] string EndColour);
    }
    [TypeLibType(0x1040), ComImport, Guid("A2F88A91-0C6C-436B-9C2B-FD46809EC544")]
    public interface IeWareReportExecute
    {
        /// <summary>
        /// Unlike the pipeline Execute, Arg here is not marked Optional, so C# callers must always
        /// supply a value, which travels as a VARIANT.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(1)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string Execute([In, MarshalAs(UnmanagedType.Struct)] object Arg);
    }
    [Guid("34A91830-2CF0-11D5-A96E-005004A81B13"), ComImport, TypeLibType(0x1040)]
    public interface IeWareReportFields
    {
        /// <summary>
        /// The new field is returned as an interface pointer typed as the valbeRenReportField class.
        /// </summary>
        [return: MarshalAs(UnmanagedType.Interface)]
        [MethodImpl(MethodImplOptions.InternalCall), DispId(3)]
        valbeRenReportField New();
        /// <summary>
        /// Move takes the current index and the target index, and Remove takes one index. No range
        /// checks exist on the managed side, so out-of-range indices reach the component as given.
        /// </summary>
        [DispId(5), MethodImpl(MethodImplOptions.InternalCall)]
        void Move([In] int CurIndex, [In] int NewIndex);
        [DispId(6), MethodImpl(MethodImplOptions.InternalCall)]
        void Remove([In] int Index);
    }
    [ComImport, TypeLibType(0x1040), Guid("34A91838-2CF0-11D5-A96E-005004A81B13")]
    public interface IeWareReportGroups
    {
        /// <summary>
        /// These are the same Move and Remove signatures as in the field collection. Here New is
        /// declared last, yet its DispId is still 3.
        /// </summary>
        [DispId(5), MethodImpl(MethodImplOptions.InternalCall)]
        void Move([In] int CurIndex, [In] int NewIndex);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(6)]
        void Remove([In] int Index);
        /// <summary>
        /// The new group is returned as an interface pointer typed as valbeRenReportBand.
        /// </summary>
        [return: MarshalAs(UnmanagedType.Interface)]
        [DispId(3), MethodImpl(MethodImplOptions.InternalCall)]
        valbeRenReportBand New();
    }
    [Guid("3AE723B1-45EA-11D5-A987-005004A81B13"), ComImport, TypeLibType(0x1040)]
    public interface IeWareReportList
    {
        /// <summary>
        /// This Execute has the same signature and DispId as the one in the report-execute
        /// interface, but it is bound through a different Guid.
        /// </summary>
        [DispId(1), MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string Execute([In, MarshalAs(UnmanagedType.Struct)] object Arg);
    }
}
