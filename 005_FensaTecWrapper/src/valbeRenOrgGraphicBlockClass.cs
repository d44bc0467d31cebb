/*
 * A managed proxy for a COM class with a large set of image and drawing methods. Calling new
 * activates the COM object by its Guid, and every extern member is passed on to that object. Most
 * methods return a bool from the COM object. Script returns an int, while OrgTree, Execute and
 * LockData return BSTR strings. Coordinates and sizes go across by value as 32-bit ints, and text,
 * colors and file names go as BSTRs, so no checking happens on the managed side.
 */
using System.Collections;
using System.Reflection;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace FensaTec.Wrapper;

[ComImport]
[ClassInterface(ClassInterfaceType.None)]
[Guid("901CD1D7-1103-46C9-9A87-1E3E45564328")]
[TypeLibType(TypeLibTypeFlags.FCanCreate)]
[DefaultMember("Name")]
public class valbeRenOrgGraphicBlockClass : IeWareOrgGraphicBlock, valbeRenOrgGraphicBlock
{
    [DispId(1)]
    [MethodImpl(MethodImplOptions.InternalCall)]
    [return: MarshalAs(UnmanagedType.BStr)]
    extern virtual public string Execute([In][Optional][MarshalAs(UnmanagedType.Struct)] object Arg);

    [DispId(233)]
    [MethodImpl(MethodImplOptions.InternalCall)]
    extern virtual public bool Validate();

    /// <summary>
    /// DispId -4 is the standard COM enumerator ID. The custom marshaler exposes the IEnumVARIANT
    /// that the object returns as an IEnumerator, which is what foreach uses.
    /// </summary>
    [MethodImpl(MethodImplOptions.InternalCall)]
    [DispId(-4)]
    [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalType = "System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=2.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")]
    extern virtual public IEnumerator GetEnumerator();

    [DispId(588)]
    [MethodImpl(MethodImplOptions.InternalCall)]
    [return: MarshalAs(UnmanagedType.BStr)]
    extern virtual public string LockData([In][Optional][MarshalAs(UnmanagedType.Struct)] object Arg);

    /// <summary>
    /// The file names for LoadBMP, LoadJPG, LoadImage and the SaveAs methods pass to the COM object
    /// unchanged as BSTRs. Managed code does no path checking before the call.
    /// </summary>
    [DispId(20)]
    [MethodImpl(MethodImplOptions.InternalCall)]
    extern virtual public bool LoadBMP([In][MarshalAs(UnmanagedType.BStr)] string vFileName);

    [DispId(21)]
    [MethodImpl(MethodImplOptions.InternalCall)]
    extern virtual public bool LoadJPG([In][MarshalAs(UnmanagedType.BStr)] string vFileName);

    [DispId(22)]
    [MethodImpl(MethodImplOptions.InternalCall)]
    extern virtual public bool Grayscale();

    [MethodImpl(MethodImplOptions.InternalCall)]
    [DispId(23)]
    extern virtual public bool Rotate([In] int angle);

    [DispId(24)]
    [MethodImpl(MethodImplOptions.InternalCall)]
    extern virtual public bool FlipHoriz();

    [DispId(25)]
    [MethodImpl(MethodImplOptions.InternalCall)]
    extern virtual public bool FlipVert();

    /// <summary>
    /// The coordinate arguments are plain ints, sent in the order they are listed. Callers must
    /// keep each X with its matching Y, because the interop layer cannot detect a swapped pair.
    /// </summary>
    [DispId(26)]
    [MethodImpl(MethodImplOptions.InternalCall)]
    extern virtual public bool RoundRect([In] int X1, [In] int Y1, [In] int X2, [In] int Y2, [In] int X3, [In] int Y3);

    [MethodImpl(MethodImplOptions.InternalCall)]
    [DispId(27)]
    extern virtual public bool PieShape([In] int X1, [In] int Y1, [In] int X2, [In] int Y2, [In] int X3, [In] int Y3, [In] int X4, [In] int Y4);

    [DispId(28)]
    [MethodImpl(MethodImplOptions.InternalCall)]
    extern virtual public bool Chord([In] int X1, [In] int Y1, [In] int X2, [In] int Y2, [In] int X3, [In] int Y3, [In] int X4, [In] int Y4);

    [DispId(29)]
    [MethodImpl(MethodImplOptions.InternalCall)]
    extern virtual public bool Ellipse([In] int X1, [In] int Y1, [In] int X2, [In] int Y2);

    [DispId(30)]
    [MethodImpl(MethodImplOptions.InternalCall)]
    extern virtual public bool Arc([In] int X1, [In] int Y1, [In] int X2, [In] int Y2, [In] int X3, [In] int Y3, [In] int X4, [In] int Y4);

    [MethodImpl(MethodImplOptions.InternalCall)]
    [DispId(31)]
    extern virtual public bool FontSize([In] int Size);

    [DispId(32)]
    [MethodImpl(MethodImplOptions.InternalCall)]
    extern virtual public bool PenWidth([In] int Width);

    [DispId(33)]
    [MethodImpl(MethodImplOptions.InternalCall)]
    extern virtual public bool Rectangle([In] int X1, [In] int Y1, [In] int X2, [In] int Y2);

    /// <summary>
    /// Transparent carries a default of true in its metadata. Without an Optional attribute,
    /// though, a C# caller still has to pass a value for it.
    /// </summary>
    [MethodImpl(MethodImplOptions.InternalCall)]
    [DispId(34)]
    extern virtual public bool TextOut([In] int X, [In] int Y, [In][MarshalAs(UnmanagedType.BStr)] string Text, [DefaultParameterValue(true)][In] bool Transparent);

    [MethodImpl(MethodImplOptions.InternalCall)]
    [DispId(35)]
    extern virtual public bool MoveTo([In] int X, [In] int Y);

    [DispId(36)]
    [MethodImpl(MethodImplOptions.InternalCall)]
    extern virtual public bool LineTo([In] int X, [In] int Y);

    [MethodImpl(MethodImplOptions.InternalCall)]
    [DispId(37)]
    extern virtual public bool SaveAsJPG([In][MarshalAs(UnmanagedType.BStr)] string destFilename);

    [MethodImpl(MethodImplOptions.InternalCall)]
    [DispId(38)]
    extern virtual public bool SaveAsWBMP([In][MarshalAs(UnmanagedType.BStr)] string destFilename);

    /// <summary>
    /// Script returns an int from the COM object, not a bool. A success check written for the
    /// drawing methods will not fit its result.
    /// </summary>
    [DispId(39)]
    [MethodImpl(MethodImplOptions.InternalCall)]
    extern virtual public int Script([In][MarshalAs(UnmanagedType.BStr)] string Text);

    /// <summary>
    /// Save may be left out. The Optional and DefaultParameterValue pair makes the C# compiler pass
    /// false in that case.
    /// </summary>
    [DispId(40)]
    [MethodImpl(MethodImplOptions.InternalCall)]
    extern virtual public bool UpdateValue([Optional][DefaultParameterValue(false)][In] bool Save);

    [DispId(43)]
    [MethodImpl(MethodImplOptions.InternalCall)]
    extern virtual public bool FontColor([In][MarshalAs(UnmanagedType.BStr)] string Color);

    [DispId(44)]
    [MethodImpl(MethodImplOptions.InternalCall)]
    extern virtual public bool PenColor([In][MarshalAs(UnmanagedType.BStr)] string Color);

    [MethodImpl(MethodImplOptions.InternalCall)]
    [DispId(45)]
    extern virtual public bool Monochrome([In] bool State);

    /// <summary>
    /// Colors may be left out, and 64 is then passed for it. StartColor, EndColor and Direction are
    /// all required BSTR strings.
    /// </summary>
    [DispId(46)]
    [MethodImpl(MethodImplOptions.InternalCall)]
    extern virtual public bool GradientFill([In][MarshalAs(UnmanagedType.BStr)] string StartColor, [In][MarshalAs(UnmanagedType.BStr)] string EndColor, [In][MarshalAs(UnmanagedType.BStr)] string Direction, [Optional][DefaultParameterValue(64)][In] int Colors);

    [MethodImpl(MethodImplOptions.InternalCall)]
    [DispId(47)]
    extern virtual public bool Resize([In] int X, [In] int Y);

    /// <summary>
    /// Animation, Brush, Effect, Pen and Font share one shape: they send a Mode string and a Value
    /// string to the COM object and get a bool back. The COM object, not this class, decides which
    /// Mode strings it accepts.
    /// </summary>
    [DispId(141)]
    [MethodImpl(MethodImplOptions.InternalCall)]
    extern virtual public bool Animation([In][MarshalAs(UnmanagedType.BStr)] string Mode, [In][MarshalAs(UnmanagedType.BStr)] string Value);

    [MethodImpl(MethodImplOptions.InternalCall)]
    [DispId(142)]
    extern virtual public bool Brush([In][MarshalAs(UnmanagedType.BStr)] string Mode, [In][MarshalAs(UnmanagedType.BStr)] string Value);

    [DispId(143)]
    [MethodImpl(MethodImplOptions.InternalCall)]
    extern virtual public bool Effect([In][MarshalAs(UnmanagedType.BStr)] string Mode, [In][MarshalAs(UnmanagedType.BStr)] string Value);

    [MethodImpl(MethodImplOptions.InternalCall)]
    [DispId(146)]
    extern virtual public bool LoadImage([In][MarshalAs(UnmanagedType.BStr)] string FileName);

    [DispId(147)]
    [MethodImpl(MethodImplOptions.InternalCall)]
    extern virtual public bool Pen([In][MarshalAs(UnmanagedType.BStr)] string Mode, [In][MarshalAs(UnmanagedType.BStr)] string Value);

    [DispId(148)]
    [MethodImpl(MethodImplOptions.InternalCall)]
    extern virtual public bool Font([In][MarshalAs(UnmanagedType.BStr)] string Mode, [In][MarshalAs(UnmanagedType.BStr)] string Value);

    /// <summary>
    /// Unlike TextOut, this takes a bounding rectangle as Left, Top, Right, Bottom. Neither bool
    /// flag has a default, so every call must supply both.
    /// </summary>
    [MethodImpl(MethodImplOptions.InternalCall)]
    [DispId(149)]
    extern virtual public bool TextOutCenter([In] int Left, [In] int Top, [In] int Right, [In] int Bottom, [In][MarshalAs(UnmanagedType.BStr)] string Text, [In] bool Transparent, [In] bool Ellipse);

    /// <summary>
    /// The BSTR result is converted to a managed string, and a null BSTR comes back as null.
    /// </summary>
    [DispId(3)]
    [MethodImpl(MethodImplOptions.InternalCall)]
    [return: MarshalAs(UnmanagedType.BStr)]
    extern virtual public string OrgTree([In][MarshalAs(UnmanagedType.BStr)] string Mode, [In][MarshalAs(UnmanagedType.BStr)] string Value);
    /// <summary>
    /// These properties are extern as well, so every read or write is a round trip to the COM
    /// object rather than access to a cached field.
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
}
