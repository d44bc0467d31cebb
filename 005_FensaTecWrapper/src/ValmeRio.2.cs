/*
 * Declares COM interfaces for an external automation component's entities, entity collections,
 * entry blocks, group blocks, file blocks and 3D graphic blocks. None holds managed logic. Every
 * method is InternalCall, so the runtime forwards each call into the COM object. Along the way it
 * converts strings to and from BSTRs, object arguments to VARIANTs and interface returns to
 * runtime callable wrappers. Each Guid, and the order of members, must match the component's type
 * library, because casts check the IID and calls are bound by slot position.
 */
using System;
using System.Collections;
using System.Reflection;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace FensaTec.Wrapper
{
    /// <summary>
    /// The Guid is the IID the runtime asks for through QueryInterface when a COM object is cast to
    /// this type; if it does not match, the cast throws InvalidCastException. TypeLibType 0x1040
    /// combines the dual (0x40) and dispatchable (0x1000) flags. No ComInterfaceType is given, so
    /// the interface is treated as dual and calls go through vtable slots in declaration order.
    /// Inserting or reordering members shifts every later call onto the wrong native method.
    /// </summary>
    [Guid("2326BC8D-743E-46B7-B283-C744A50CA1C0")]
    [ComImport]
    [TypeLibType(0x1040)]
    public interface IeWareEntity : IeWareRecord
    {
        /// <summary>
        /// DispId -4 is DISPID_NEWENUM. The custom marshaler wraps the IEnumVARIANT returned by the
        /// object in an IEnumerator, and that is what lets a C# foreach run over an entity through
        /// this GetEnumerator pattern.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(-4)]
        [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalType = "System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=2.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")]
        IEnumerator GetEnumerator();
        [DispId(1)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void NextRecord();
        [DispId(2)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void SaveChanges();
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(4)]
        void UpdateFromBlock([MarshalAs(UnmanagedType.BStr), In] string BlockName);
        /// <summary>
        /// SpecialName marks this as an accessor-style method, but no property declares it, so C#
        /// callers invoke get_ItemAsString directly. They pass the field name and receive the value
        /// converted from a BSTR.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.BStr)]
        [SpecialName]
        [DispId(5)]
        string get_ItemAsString([MarshalAs(UnmanagedType.BStr), In] string FieldName);
        [DispId(7)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void FirstRecord();
        [DispId(9)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string RecordLock();
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(11)]
        void SetUpdateQuery();
        /// <summary>
        /// Both names are marked In, so they cross as BSTRs one way only and nothing is marshaled
        /// back into the managed strings.
        /// </summary>
        [DispId(14)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void SetWorkflowInfo([MarshalAs(UnmanagedType.BStr), In] string vWorkflowName, [MarshalAs(UnmanagedType.BStr), In] string vWorkflowState);
        [DispId(103)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string ErrorMessage();
        /// <summary>
        /// The runtime queries the returned pointer for valbeRenEntityCollection's interface and
        /// hands back a wrapper typed that way.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(301)]
        [return: MarshalAs(UnmanagedType.Interface)]
        valbeRenEntityCollection GetCollection([MarshalAs(UnmanagedType.BStr), In] string EntityName);
    }
}

namespace FensaTec.Wrapper
{
    /// <summary>
    /// No base interface is listed, so the vtable of this dual interface holds the IDispatch slots
    /// followed by Add, Delete, GetFirst, GetNext, GetLast, BOC and EOC in exactly this order.
    /// </summary>
    [ComImport]
    [TypeLibType(0x1040)]
    [Guid("B4AA701F-DBB5-48B5-967B-5E064FD1D7B7")]
    public interface IeWareEntityCollection
    {
        /// <summary>
        /// Arg is an Optional object marshaled as a VARIANT. A C# caller that omits it passes
        /// Type.Missing, which reaches the component as a missing-argument VARIANT. The default for
        /// Value is compiled into each caller.
        /// </summary>
        [DispId(1)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Interface)]
        valbeRenEntity Add([MarshalAs(UnmanagedType.Struct), Optional, In] object Arg, [MarshalAs(UnmanagedType.BStr), In] string Value = "");
        [DispId(2)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void Delete([In] int Index);
        [DispId(5)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Interface)]
        valbeRenEntity GetFirst();
        [DispId(6)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Interface)]
        valbeRenEntity GetNext();
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(7)]
        [return: MarshalAs(UnmanagedType.Interface)]
        valbeRenEntity GetLast();
        /// <summary>
        /// BOC and EOC come back as VARIANT_BOOL, the default for bool on COM interfaces, and the
        /// runtime turns that into a managed bool.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(8)]
        bool BOC();
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(9)]
        bool EOC();
    }
}

namespace FensaTec.Wrapper
{
    [Guid("E57E69E0-37A7-11D4-B269-0050DA36164A")]
    [TypeLibType(0x1040)]
    [ComImport]
    [DefaultMember("Name")]
    public interface IeWareEntryBlock : IeWareBlock
    {
        /// <summary>
        /// Execute, Validate, GetEnumerator and LockData appear with the same DispIds (1, 233, -4,
        /// 588) on the entry, group and file block interfaces. Late-bound callers therefore reach
        /// the same-numbered member whichever block type they hold, while early-bound calls still
        /// use each interface's own vtable.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string Execute([MarshalAs(UnmanagedType.Struct), Optional, In] object Arg);
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(233)]
        bool Validate();
        [DispId(-4)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalType = "System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=2.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")]
        IEnumerator GetEnumerator();
        [DispId(588)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string LockData([MarshalAs(UnmanagedType.Struct), Optional, In] object Arg);
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(23)]
        void RemoveLookup([MarshalAs(UnmanagedType.BStr), In] string Item);
    }
}

namespace FensaTec.Wrapper
{
    [Guid("83D1B765-9B4D-427F-A5CA-01A246FC61AA")]
    [ComImport]
    [TypeLibType(0x1040)]
    public interface IeWareEntryGroupBlock : IeWareBlockContainer
    {
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string Execute([MarshalAs(UnmanagedType.Struct), Optional, In] object Arg);
        [DispId(233)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        bool Validate();
        [DispId(-4)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalType = "System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=2.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")]
        IEnumerator GetEnumerator();
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.BStr)]
        [DispId(588)]
        string LockData([MarshalAs(UnmanagedType.Struct), Optional, In] object Arg);
        /// <summary>
        /// NewBlock is an object marshaled as a VARIANT, so a caller can pass either a plain value
        /// or a COM object. If Position is omitted, the C# compiler supplies -1 at the call site.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Interface)]
        [DispId(521)]
        IeWareBlock AddBlock([MarshalAs(UnmanagedType.Struct), In] object NewBlock, [In] int Position = -1);
        [DispId(522)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Interface)]
        IeWareBlock GetBlock([MarshalAs(UnmanagedType.BStr), In] string BlockName);
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(526)]
        void AddButton([MarshalAs(UnmanagedType.BStr), In] string ButtonString);
        [DispId(528)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void DeleteBlock([MarshalAs(UnmanagedType.BStr), In] string BlockName);
        /// <summary>
        /// Position defaults to -1 and NewLine to true when a caller omits them. These defaults are
        /// baked into callers at compile time, so changing them here has no effect until those
        /// callers are rebuilt.
        /// </summary>
        [DispId(5)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Interface)]
        valbeRenEntryBlock AddEntry([MarshalAs(UnmanagedType.Struct), In] object EntryName, [In] int Position = -1, [In] bool NewLine = true);
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Interface)]
        [DispId(6)]
        valbeRenEntryBlock GetEntry([MarshalAs(UnmanagedType.BStr), In] string EntryName);
        [DispId(7)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void DeleteEntry([MarshalAs(UnmanagedType.BStr), In] string EntryName);
    }
}

namespace FensaTec.Wrapper
{
    [ComImport]
    [DefaultMember("Name")]
    [Guid("8177CD39-FFDD-11D3-8168-005004F658FC")]
    [TypeLibType(0x1040)]
    public interface IeWareFileBlock : IeWareBlock
    {
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string Execute([MarshalAs(UnmanagedType.Struct), Optional, In] object Arg);
        [DispId(233)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        bool Validate();
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalType = "System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=2.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")]
        [DispId(-4)]
        IEnumerator GetEnumerator();
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(588)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string LockData([MarshalAs(UnmanagedType.Struct), Optional, In] object Arg);
        /// <summary>
        /// These properties carry no DispId or MethodImpl attribute. Their accessors take vtable
        /// slots after LockData in declaration order, each getter before its setter, and the bool
        /// properties marshal as VARIANT_BOOL.
        /// </summary>
        string DirectoryPath { get; set; }
        string FileName { get; set; }
        bool Translate { get; set; }
        bool ProperCase { get; set; }
    }
}

namespace FensaTec.Wrapper
{
    /// <summary>
    /// No base interface is listed, so ViewPoint, MoveTo3d and LineTo3d take the first three slots
    /// after IDispatch, in this order.
    /// </summary>
    [ComImport]
    [Guid("024395C0-275B-11D5-A96A-005004A81B13")]
    [TypeLibType(0x1040)]
    public interface IeWareGraphic3dBlock
    {
        /// <summary>
        /// Value is an Optional int with no stated default, so a C# caller that omits it passes 0.
        /// </summary>
        [DispId(1)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string ViewPoint([MarshalAs(UnmanagedType.BStr), In] string Mode, [Optional, In] int Value);
        /// <summary>
        /// The coordinates are passed by value as 8-byte doubles, and the success flag comes back
        /// as VARIANT_BOOL, which the runtime converts to bool.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(2)]
        bool MoveTo3d([In] double X, [In] double Y, [In] double Z);
        [DispId(3)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        bool LineTo3d([In] double X, [In] double Y, [In] double Z);
    }
}
