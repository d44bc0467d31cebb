/*
 * Wraps a COM graphic block object for .NET. The class is a ComImport shell with no managed
 * bodies, so each extern member is routed by the runtime to the COM object created from the class
 * Guid. The members fall into two groups: block plumbing that repeats the DispIds used by the
 * other block classes (Execute, Validate, enumeration, LockData), and image work such as loading,
 * drawing, pen and font settings, resizing and saving. Strings cross the boundary as BSTRs, and
 * most image calls return a bool result from the COM side.
 */
using System;
using System.Collections;
using System.Reflection;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace FensaTec.Wrapper
{
	/// <summary>
	/// ClassInterfaceType.None means no class interface is generated, so callers reach the members
	/// through the two implemented interfaces. With ComImport, constructing this class creates the
	/// COM object registered under the Guid, which FCanCreate marks as creatable.
	/// </summary>
	[ClassInterface(ClassInterfaceType.None), DefaultMember("Name"), ComImport, Guid("4403EFE3-0195-11D4-91A4-005004A840A5"), TypeLibType(TypeLibTypeFlags.FCanCreate)]
	public class valbeRenGraphicBlockClass : IeWareGraphicBlock, valbeRenGraphicBlock
	{
		// Methods

		[MethodImpl(MethodImplOptions.InternalCall), DispId(1)]
		[return: MarshalAs(UnmanagedType.BStr)]
		public virtual extern string Execute([In, Optional, MarshalAs(UnmanagedType.Struct)] object Arg);
		
		/// <summary>
		/// DispId 233 is shared by every block class here, so late-bound callers can validate any
		/// block the same way.
		/// </summary>
		[DispId(233), MethodImpl(MethodImplOptions.InternalCall)]
		public virtual extern bool Validate();

		/// <summary>
		/// DispId -4 is the standard new-enumerator id. The custom marshaler wraps the returned COM
		/// enumerator as an IEnumerator, which lets a foreach walk the block.
		/// </summary>
		[DispId(-4), MethodImpl(MethodImplOptions.InternalCall)]
		[return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalType="System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=2.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")]
		public virtual extern IEnumerator GetEnumerator();
		
		/// <summary>
		/// When a C# caller leaves out an [Optional] object argument, the compiler passes
		/// Missing.Value. The interop layer sends that to COM as the 'parameter not found' VARIANT,
		/// the same as for Execute.
		/// </summary>
		[DispId(588), MethodImpl(MethodImplOptions.InternalCall)]
		[return: MarshalAs(UnmanagedType.BStr)]
		public virtual extern string LockData([Optional, In, MarshalAs(UnmanagedType.Struct)] object Arg);

		/// <summary>
		/// The file name goes to the COM object as a BSTR. The bool return is the only success
		/// signal here, since no exception is declared.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall), DispId(20)]
		public virtual extern bool LoadBMP([In, MarshalAs(UnmanagedType.BStr)] string vFileName);

		[MethodImpl(MethodImplOptions.InternalCall), DispId(21)]
		public virtual extern bool LoadJPG([In, MarshalAs(UnmanagedType.BStr)] string vFileName);

		[MethodImpl(MethodImplOptions.InternalCall), DispId(22)]
		public virtual extern bool Grayscale();
		
		[MethodImpl(MethodImplOptions.InternalCall), DispId(23)]
		public virtual extern bool Rotate([In] int angle);
		
		[MethodImpl(MethodImplOptions.InternalCall), DispId(24)]
		public virtual extern bool FlipHoriz();
		
		[MethodImpl(MethodImplOptions.InternalCall), DispId(25)]
		public virtual extern bool FlipVert();
		
		/// <summary>
		/// RoundRect takes three coordinate pairs, while PieShape, Chord and Arc below take four.
		/// Argument order must match the COM signature, because no names are checked at call time.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall), DispId(26)]
		public virtual extern bool RoundRect([In] int X1, [In] int Y1, [In] int X2, [In] int Y2, [In] int X3, [In] int Y3);
		
		[MethodImpl(MethodImplOptions.InternalCall), DispId(27)]
		public virtual extern bool PieShape([In] int X1, [In] int Y1, [In] int X2, [In] int Y2, [In] int X3, [In] int Y3, [In] int X4, [In] int Y4);
		
		[DispId(28), MethodImpl(MethodImplOptions.InternalCall)]
		public virtual extern bool Chord([In] int X1, [In] int Y1, [In] int X2, [In] int Y2, [In] int X3, [In] int Y3, [In] int X4, [In] int Y4);

		[MethodImpl(MethodImplOptions.InternalCall), DispId(29)]
		public virtual extern bool Ellipse([In] int X1, [In] int Y1, [In] int X2, [In] int Y2);

		[DispId(30), MethodImpl(MethodImplOptions.InternalCall)]
		public virtual extern bool Arc([In] int X1, [In] int Y1, [In] int X2, [In] int Y2, [In] int X3, [In] int Y3, [In] int X4, [In] int Y4);

		[DispId(31), MethodImpl(MethodImplOptions.InternalCall)]
		public virtual extern bool FontSize([In] int Size);

		[DispId(32), MethodImpl(MethodImplOptions.InternalCall)]
		public virtual extern bool PenWidth([In] int Width);

		[MethodImpl(MethodImplOptions.InternalCall), DispId(33)]
		public virtual extern bool Rectangle([In] int X1, [In] int Y1, [In] int X2, [In] int Y2);

		/// <summary>
		/// DefaultParameterValue records true as this parameter's default in metadata, without
		/// using C# default syntax.
		/// </summary>
		[DispId(34), MethodImpl(MethodImplOptions.InternalCall)]
		public virtual extern bool TextOut([In] int X, [In] int Y, [In, MarshalAs(UnmanagedType.BStr)] string Text, [In, DefaultParameterValue(true)] bool Transparent);

		[MethodImpl(MethodImplOptions.InternalCall), DispId(35)]
		public virtual extern bool MoveTo([In] int X, [In] int Y);

		[DispId(36), MethodImpl(MethodImplOptions.InternalCall)]
		public virtual extern bool LineTo([In] int X, [In] int Y);

		[DispId(37), MethodImpl(MethodImplOptions.InternalCall)]
		public virtual extern bool SaveAsJPG([In, MarshalAs(UnmanagedType.BStr)] string destFilename);

		[MethodImpl(MethodImplOptions.InternalCall), DispId(38)]
		public virtual extern bool SaveAsWBMP([In, MarshalAs(UnmanagedType.BStr)] string destFilename);

		/// <summary>
		/// Script returns an int instead of the bool used by the other drawing calls, so callers
		/// must not treat its result as a success flag.
		/// </summary>
		[DispId(39), MethodImpl(MethodImplOptions.InternalCall)]
		public virtual extern int Script([In, MarshalAs(UnmanagedType.BStr)] string Text);

		/// <summary>
		/// A C# caller that omits Save passes false.
		/// </summary>
		[DispId(40), MethodImpl(MethodImplOptions.InternalCall)]
		public virtual extern bool UpdateValue([In] bool Save = false);

		[MethodImpl(MethodImplOptions.InternalCall), DispId(43)]
		public virtual extern bool FontColor([In, MarshalAs(UnmanagedType.BStr)] string Color);

		[MethodImpl(MethodImplOptions.InternalCall), DispId(44)]
		public virtual extern bool PenColor([In, MarshalAs(UnmanagedType.BStr)] string Color);

		[MethodImpl(MethodImplOptions.InternalCall), DispId(45)]
		public virtual extern bool Monochrome([In] bool State);

		/// <summary>
		/// Colors defaults to 0x40, which is 64, when the caller omits it. The three colour and
		/// direction arguments are always required.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall), DispId(46)]
		public virtual extern bool GradientFill([In, MarshalAs(UnmanagedType.BStr)] string StartColor, [In, MarshalAs(UnmanagedType.BStr)] string EndColor, [In, MarshalAs(UnmanagedType.BStr)] string Direction, [In] int Colors = 0x40);

		/// <summary>
		/// From here the DispIds are written in hex. 0x2f is 47, which follows the decimal run
		/// 43–46. The next id, 0x8d, is 141, so the dispatch ids are not contiguous.
		/// </summary>
		[DispId(0x2f), MethodImpl(MethodImplOptions.InternalCall)]
		public virtual extern bool Resize([In] int X, [In] int Y);

		[DispId(0x8d), MethodImpl(MethodImplOptions.InternalCall)]
		public virtual extern bool Animation([In, MarshalAs(UnmanagedType.BStr)] string Mode, [In, MarshalAs(UnmanagedType.BStr)] string Value);

		[DispId(0x8e), MethodImpl(MethodImplOptions.InternalCall)]
		public virtual extern bool Brush([In, MarshalAs(UnmanagedType.BStr)] string Mode, [In, MarshalAs(UnmanagedType.BStr)] string Value);

		[DispId(0x8f), MethodImpl(MethodImplOptions.InternalCall)]
		public virtual extern bool Effect([In, MarshalAs(UnmanagedType.BStr)] string Mode, [In, MarshalAs(UnmanagedType.BStr)] string Value);

		/// <summary>
		/// 0x92 is 146. LoadImage takes a generic file name, unlike LoadBMP (20) and LoadJPG (21),
		/// which are tied to one format by name.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall), DispId(0x92)]
		public virtual extern bool LoadImage([In, MarshalAs(UnmanagedType.BStr)] string FileName);

		[DispId(0x93), MethodImpl(MethodImplOptions.InternalCall)]
		public virtual extern bool Pen([In, MarshalAs(UnmanagedType.BStr)] string Mode, [In, MarshalAs(UnmanagedType.BStr)] string Value);

		[MethodImpl(MethodImplOptions.InternalCall), DispId(0x94)]
		public virtual extern bool Font([In, MarshalAs(UnmanagedType.BStr)] string Mode, [In, MarshalAs(UnmanagedType.BStr)] string Value);

		/// <summary>
		/// None of the seven arguments has a default, so every call must supply both bool flags.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall), DispId(0x95)]
		public virtual extern bool TextOutCenter([In] int Left, [In] int Top, [In] int Right, [In] int Bottom, [In, MarshalAs(UnmanagedType.BStr)] string Text, [In] bool Transparent, [In] bool Ellipse);
	    /// <summary>
	    /// These properties carry no DispId or MethodImpl attributes. Being extern members of a
	    /// ComImport class, they still resolve on the same COM object through the implemented
	    /// interfaces.
	    /// </summary>
	    public virtual extern bool DisplayForm { get; set; }
	    public virtual extern int Border { get; set; }
	    public virtual extern string Description { get; set; }
	    public virtual extern int ImageHeight { get; set; }
	    public virtual extern int ImageWidth { get; set; }
	    /// <summary>
	    /// SaveAsGifs is a settable property rather than a method like SaveAsJPG and SaveAsWBMP, so
	    /// it is set before a save step instead of being called.
	    /// </summary>
	    public virtual extern bool SaveAsGifs { get; set; }
	    public virtual extern string Value { get; set; }
	    public virtual extern int hSpace { get; set; }
	    public virtual extern int vSpace { get; set; }
	}
}
