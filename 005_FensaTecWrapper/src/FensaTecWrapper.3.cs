/*
 * Declares managed classes for COM coclasses: a pipeline graphic, a query, a record, and several
 * report objects (block, chart, execute, fields, groups, list). Each class is marked ComImport
 * with a Guid that serves as its class ID, so creating one with new asks the runtime to create the
 * COM object. The extern InternalCall members have no managed bodies, and the runtime forwards
 * each call to that COM object through the interfaces the class lists. Strings cross as BSTRs and
 * object arguments as VARIANTs. None of the classes declares fields, so all state lives in the COM
 * objects.
 */
namespace FensaTec.Wrapper
{
    using System;
    using System.Collections;
    using System.ComponentModel;
    using System.Reflection;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    /// <summary>
    /// ClassInterfaceType.None means no class interface is generated, so members are reached
    /// through IeWarePipelineGraphic and valbeRenPipelineGraphic. The TypeLibType value 2 is the
    /// flag that TypeLibTypeFlags names FCanCreate.
    /// </summary>
    [ComImport, DefaultMember("Name"), Guid("024395C6-275B-11D5-A96A-005004A81B13"), TypeLibType((short)2), ClassInterface(ClassInterfaceType.None)]
    public class valbeRenPipelineGraphicClass : IeWarePipelineGraphic, valbeRenPipelineGraphic
    {
        /// <summary>
        /// Arg is marshalled as a VARIANT and may be omitted. The returned BSTR is copied into a
        /// managed string and then freed by the marshaller.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(1)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string Execute([Optional, In, MarshalAs(UnmanagedType.Struct)] object Arg);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0xe9)]
        public virtual extern bool Validate();

        /// <summary>
        /// DispId -4 is the standard DISPID_NEWENUM. The custom marshaler wraps the IEnumVARIANT
        /// that the COM object returns as an IEnumerator, which yields each element as an object.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(-4)]
        [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalType="System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=2.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")]
        public virtual extern IEnumerator GetEnumerator();

        /// <summary>
        /// Uses the same optional-VARIANT-in, BSTR-out pattern as Execute.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(588)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string LockData([Optional, In, MarshalAs(UnmanagedType.Struct)] object Arg);

        /// <summary>
        /// The file name is passed unchanged as a BSTR. Success or failure comes back only as the
        /// bool that the COM object returns, not as an exception raised here.
        /// </summary>
        [DispId(20), MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern bool LoadBMP([MarshalAs(UnmanagedType.BStr), In] string vFileName);
        [DispId(21), MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern bool LoadJPG([MarshalAs(UnmanagedType.BStr), In] string vFileName);
        [DispId(22), MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern bool Grayscale();
        [DispId(23), MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern bool Rotate([In] int angle);
        [DispId(24), MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern bool FlipHoriz();
        [DispId(25), MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern bool FlipVert();

        /// <summary>
        /// The coordinates get no range or order check on the managed side and pass straight
        /// through to the COM method.
        /// </summary>
        [DispId(26), MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern bool RoundRect([In] int X1, [In] int Y1, [In] int X2, [In] int Y2, [In] int X3, [In] int Y3);
        [DispId(27), MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern bool PieShape([In] int X1, [In] int Y1, [In] int X2, [In] int Y2, [In] int X3, [In] int Y3, [In] int X4, [In] int Y4);
        [DispId(28), MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern bool Chord([In] int X1, [In] int Y1, [In] int X2, [In] int Y2, [In] int X3, [In] int Y3, [In] int X4, [In] int Y4);
        [DispId(29), MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern bool Ellipse([In] int X1, [In] int Y1, [In] int X2, [In] int Y2);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(30)]
        public virtual extern bool Arc([In] int X1, [In] int Y1, [In] int X2, [In] int Y2, [In] int X3, [In] int Y3, [In] int X4, [In] int Y4);
        /// <summary>
        /// From here on, DispIds are written in hex but continue the decimal run: 0x1f is 31, which
        /// follows Arc at 30, and 0x2f is 47.
        /// </summary>
        [DispId(0x1f), MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern bool FontSize([In] int Size);
        [DispId(0x20), MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern bool PenWidth([In] int Width);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x21)]
        public virtual extern bool Rectangle([In] int X1, [In] int Y1, [In] int X2, [In] int Y2);

        /// <summary>
        /// Transparent carries a recorded default of true in metadata.
        /// </summary>
        [DispId(0x22), MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern bool TextOut([In] int X, [In] int Y, [In, MarshalAs(UnmanagedType.BStr)] string Text, [In, DefaultParameterValue(true)] bool Transparent);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x23)]
        public virtual extern bool MoveTo([In] int X, [In] int Y);
        [DispId(0x24), MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern bool LineTo([In] int X, [In] int Y);
        [DispId(0x25), MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern bool SaveAsJPG([In, MarshalAs(UnmanagedType.BStr)] string destFilename);
        [DispId(0x26), MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern bool SaveAsWBMP([In, MarshalAs(UnmanagedType.BStr)] string destFilename);
        /// <summary>
        /// Script returns an int, unlike the bool results of the drawing methods around it.
        /// </summary>
        [DispId(0x27), MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern int Script([In, MarshalAs(UnmanagedType.BStr)] string Text);
        /// <summary>
        /// A caller that omits Save passes false.
        /// </summary>
        [DispId(0x28), MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern bool UpdateValue([In] bool Save = false);
        [DispId(0x2b), MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern bool FontColor([In, MarshalAs(UnmanagedType.BStr)] string Color);
        [DispId(0x2c), MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern bool PenColor([In, MarshalAs(UnmanagedType.BStr)] string Color);
        [DispId(0x2d), MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern bool Monochrome([In] bool State);

        /// <summary>
        /// Colours are passed as strings whose format the COM object decides. A caller that omits
        /// Colors passes 0x40, which is 64.
        /// </summary>
        [DispId(0x2e), MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern bool GradientFill([In, MarshalAs(UnmanagedType.BStr)] string StartColor, [In, MarshalAs(UnmanagedType.BStr)] string EndColor, [In, MarshalAs(UnmanagedType.BStr)] string Direction, [In] int Colors = 0x40);
        [DispId(0x2f), MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern bool Resize([In] int X, [In] int Y);

        /// <summary>
        /// This group takes Mode/Value string pairs. Its DispIds run 141–149 but skip 144 and 145.
        /// </summary>
        [DispId(141), MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern bool Animation([MarshalAs(UnmanagedType.BStr), In] string Mode, [MarshalAs(UnmanagedType.BStr), In] string Value);
        [DispId(142), MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern bool Brush([MarshalAs(UnmanagedType.BStr), In] string Mode, [MarshalAs(UnmanagedType.BStr), In] string Value);
        [DispId(143), MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern bool Effect([MarshalAs(UnmanagedType.BStr), In] string Mode, [MarshalAs(UnmanagedType.BStr), In] string Value);
        [DispId(146), MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern bool LoadImage([MarshalAs(UnmanagedType.BStr), In] string FileName);
        [DispId(147), MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern bool Pen([MarshalAs(UnmanagedType.BStr), In] string Mode, [MarshalAs(UnmanagedType.BStr), In] string Value);
        [DispId(148), MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern bool Font([MarshalAs(UnmanagedType.BStr), In] string Mode, [MarshalAs(UnmanagedType.BStr), In] string Value);
        [DispId(149), MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern bool TextOutCenter([In] int Left, [In] int Top, [In] int Right, [In] int Bottom, [In, MarshalAs(UnmanagedType.BStr)] string Text, [In] bool Transparent, [In] bool Ellipse);

        /// <summary>
        /// Only Name and Value are required. Description, Url and ColourIndex are optional, and
        /// nothing comes back from the call.
        /// </summary>
        [DispId(101), MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void AddPipeEntry([In, MarshalAs(UnmanagedType.BStr)] string Name, [In] int Value, [Optional, In, MarshalAs(UnmanagedType.BStr)] string Description, [Optional, In, MarshalAs(UnmanagedType.BStr)] string Url, [Optional, In] int ColourIndex);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(102)]
        public virtual extern bool PipelineStyle([MarshalAs(UnmanagedType.BStr), In] string Mode, [MarshalAs(UnmanagedType.BStr), In] string Value);
        /// <summary>
        /// ChooseBackground uses DispId 3, between LockData-style calls and the drawing range.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(3)]
        public virtual extern bool ChooseBackground([In] int Value);
        /// <summary>
        /// These properties carry no DispId attributes. Reads and writes still go to the COM
        /// object, just as the method calls above do.
        /// </summary>
        public virtual extern bool DisplayForm { get; set; }
        public virtual extern int Border { get; set; }
        public virtual extern string Description { get; set; }
        public virtual extern int ImageHeight { get; set; }
        public virtual extern int ImageWidth { get; set; }
        public virtual extern bool SaveAsGifs { get; set; }
        public virtual extern string Value { get; set; }
        public virtual extern int hSpace { get; set; }
        public virtual extern int vSpace { get; set; }
        public virtual extern string Pipe_Summary { get; set; }
        public virtual extern int Selected { get; set; }
    }

    /// <summary>
    /// Because the query class also implements IEnumerable, an instance can be used directly in
    /// foreach, which calls the DISPID_NEWENUM enumerator below.
    /// </summary>
    [ComImport, Guid("FB148717-320A-4DFE-AB6F-81DA14B9FA29"), ClassInterface(ClassInterfaceType.None), TypeLibType((short)2)]
    public class valbeRenQueryClass : IeWareQuery, valbeRenQuery, IEnumerable
    {
        /// <summary>
        /// ExecSql returns an int, whereas SelectSql returns nothing.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(5)]
        public virtual extern int ExecSql();
        [MethodImpl(MethodImplOptions.InternalCall), DispId(6)]
        public virtual extern void SelectSql();
        /// <summary>
        /// Next and Previous take DispIds 7 and 8, while NextRecord further down uses 10.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(7)]
        public virtual extern void Next();
        [MethodImpl(MethodImplOptions.InternalCall), DispId(8)]
        public virtual extern void Previous();

        /// <summary>
        /// This works the same way as the pipeline graphic's enumerator: IEnumVARIANT is wrapped as
        /// IEnumerator.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(-4)]
        [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalType="System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=2.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")]
        public virtual extern IEnumerator GetEnumerator();

        [MethodImpl(MethodImplOptions.InternalCall), DispId(10)]
        public virtual extern void NextRecord();

        /// <summary>
        /// FieldValue is get-only and returns the COM interface IeWareFieldValues.
        /// </summary>
        public virtual extern IeWareFieldValues FieldValue { get; }
        /// <summary>
        /// SQL has only a setter, so the statement text cannot be read back through this class.
        /// </summary>
        public virtual extern string SQL { set; }
        public virtual extern bool eof { get; }
    }

    /// <summary>
    /// The record class offers two ways to move through records. One is foreach through
    /// GetEnumerator; the other is the NextRecord, FirstRecord and eof members.
    /// </summary>
    [ComImport, Guid("96216DAC-600D-4D81-915D-8F60E9E9E5BC"), ClassInterface(ClassInterfaceType.None), TypeLibType((short)2)]
    public class valbeRenRecordClass : IeWareRecord, valbeRenRecord, IEnumerable
    {
        [DispId(-4), MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalType="System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=2.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")]
        public virtual extern IEnumerator GetEnumerator();
        [MethodImpl(MethodImplOptions.InternalCall), DispId(1)]
        public virtual extern void NextRecord();
        [MethodImpl(MethodImplOptions.InternalCall), DispId(2)]
        public virtual extern void SaveChanges();
        [MethodImpl(MethodImplOptions.InternalCall), DispId(4)]
        public virtual extern void UpdateFromBlock([MarshalAs(UnmanagedType.BStr), In] string BlockName);
        /// <summary>
        /// SpecialName marks this as the getter of an indexed property named ItemAsString. It is
        /// declared as an ordinary method that takes the field name, because the class has no
        /// indexed-property syntax for it.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(5), SpecialName]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string get_ItemAsString([MarshalAs(UnmanagedType.BStr), In] string FieldName);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(7)]
        public virtual extern void FirstRecord();
        /// <summary>
        /// RecordLock returns its result as a BSTR, which is converted to a string.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(9)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string RecordLock();
        [DispId(11), MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void SetUpdateQuery();

        /// <summary>
        /// Both workflow values are passed as BSTRs in the order shown: name first, then state.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(14)]
        public virtual extern void SetWorkflowInfo([MarshalAs(UnmanagedType.BStr), In] string vWorkflowName, [MarshalAs(UnmanagedType.BStr), In] string vWorkflowState);
        /// <summary>
        /// DeleteRecord is write-only, so the current setting cannot be read back here.
        /// </summary>
        public virtual extern bool DeleteRecord { set; }
        public virtual extern string IdField { get; }
        public virtual extern string OrderBy { get; set; }
        public virtual extern int RecordCount { get; }
        public virtual extern int RecordID { get; }
        public virtual extern bool eof { get; }
        /// <summary>
        /// The indexer reads and writes field values by name as object, marshalled as VARIANT.
        /// Unlike get_ItemAsString, it does not convert values to strings.
        /// </summary>
        public virtual extern object this[[In, MarshalAs(UnmanagedType.BStr)] string FieldName] { get; set; }
    }


    /// <summary>
    /// The report block's Execute takes no argument, unlike the VARIANT-taking Execute on the
    /// report list and report execute classes.
    /// </summary>
    [ComImport, ClassInterface(ClassInterfaceType.None), Guid("B8446E2B-2CB8-11D5-A96E-005004A81B13"), TypeLibType((short)2)]
    public class valbeRenReportBlockClass : IeWareReportBlock, valbeRenReportBlock
    {
        [DispId(15), MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string Execute();
    }


    /// <summary>
    /// The chart class declares only Gradient here, which takes a start colour and an end colour as
    /// strings.
    /// </summary>
    [ComImport, ClassInterface(ClassInterfaceType.None), Guid("F9D6FF23-4F58-11D5-A992-005004A81B13"), TypeLibType((short)2)]
    public class valbeRenReportChartClass : IeWareReportChart, valbeRenReportChart
    {
        [DispId(11), MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void Gradient([MarshalAs(UnmanagedType.BStr), In] string StartColour, [MarshalAs(UnmanagedType.BStr), In] string EndColour);
    }


    /// <summary>
    /// This Execute requires its VARIANT argument, unlike the pipeline graphic's Execute, which
    /// marks Arg as Optional.
    /// </summary>
    [ComImport, TypeLibType((short)2), Guid("E01ED1D2-0609-484A-89A9-8F39A5A7FBB4"), ClassInterface(ClassInterfaceType.None)]
    public class valbeRenReportExecuteClass : IeWareReportExecute, valbeRenReportExecute
    {
        [DispId(1), MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string Execute([In, MarshalAs(UnmanagedType.Struct)] object Arg);
    }



    [ComImport, ClassInterface(ClassInterfaceType.None), TypeLibType((short)2), Guid("34A91832-2CF0-11D5-A96E-005004A81B13")]
    public class valbeRenReportFieldsClass : IeWareReportFields, valbeRenReportFields
    {
        /// <summary>
        /// The returned COM interface pointer is wrapped as a valbeRenReportField object.
        /// </summary>
        [DispId(3), MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public virtual extern valbeRenReportField New();
        /// <summary>
        /// Move and Remove take plain int indexes, and no bounds check is made before the call.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(5)]
        public virtual extern void Move([In] int CurIndex, [In] int NewIndex);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(6)]
        public virtual extern void Remove([In] int Index);
    }


    /// <summary>
    /// The groups class uses the same DispIds as the fields class (3, 5, 6) but declares them in a
    /// different order. Late-bound calls match on DispId, so declaration order here does not change
    /// which member runs.
    /// </summary>
    [ComImport, ClassInterface(ClassInterfaceType.None), Guid("34A9183A-2CF0-11D5-A96E-005004A81B13"), TypeLibType((short)2)]
    public class valbeRenReportGroupsClass : IeWareReportGroups, valbeRenReportGroups
    {
        [MethodImpl(MethodImplOptions.InternalCall), DispId(5)]
        public virtual extern void Move([In] int CurIndex, [In] int NewIndex);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(6)]
        public virtual extern void Remove([In] int Index);
        /// <summary>
        /// Unlike the fields class, New here returns a valbeRenReportBand.
        /// </summary>
        [DispId(3), MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public virtual extern valbeRenReportBand New();
    }


    /// <summary>
    /// The report list follows the same pattern as the report execute class: a required VARIANT
    /// goes in and a BSTR string comes out.
    /// </summary>
    [ComImport, ClassInterface(ClassInterfaceType.None), Guid("3AE723B3-45EA-11D5-A987-005004A81B13"), TypeLibType((short)2)]
    public class valbeRenReportListClass : IeWareReportList, valbeRenReportList
    {
        [DispId(1), MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string Execute([In, MarshalAs(UnmanagedType.Struct)] object Arg);
    }
}
