/*
 * Declares managed runtime-callable wrappers for COM classes, so .NET code can create and call
 * them like ordinary objects. Each class is marked ComImport with a CLSID, so `new` on it creates
 * the COM object. Every extern member runs no managed code and forwards the call to that object
 * through the interface it implements. Attributes decide how arguments cross the boundary: strings
 * go as BSTRs, object parameters as VARIANTs, and returned objects come back as COM interface
 * pointers wrapped in the matching managed type. The objects link through these returns: an entity
 * hands out an entity collection, which hands out entities, and the group block returns entry
 * blocks and other blocks.
 */
using System;
using System.Collections;
using System.Reflection;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace FensaTec.Wrapper {
   /// <summary>
   /// The CLSID, FCanCreate and ClassInterfaceType.None together let `new valbeRenEntityClass()`
   /// create the COM object directly without generating an extra class interface, so callers reach
   /// it through the members declared here or the two implemented interfaces.
   /// </summary>
   [ComImport,
   GuidAttribute("485834AA-6FA3-40B9-9B8B-2CFA40CB8E08"),
   TypeLibType(TypeLibTypeFlags.FCanCreate),
   ClassInterface(ClassInterfaceType.None)]
   public class valbeRenEntityClass : valbeRenEntity, IeWareEntity {
      /// <summary>
      /// Dispatch id -4 is the standard COM new-enumerator id, and the custom marshaler wraps the
      /// returned IEnumVARIANT as an IEnumerator, so a foreach over the object walks whatever items
      /// the COM object enumerates; the block classes below repeat this pattern.
      /// </summary>
      [DispId(-4)]
      [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalType = "System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=2.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")]
      [MethodImplAttribute(MethodImplOptions.InternalCall)]
      public virtual extern IEnumerator GetEnumerator();

      /// <summary>
      /// These methods take and return nothing, so any state they change lives inside the COM
      /// object and any required call order is enforced there, not by this class.
      /// </summary>
      [DispId(1), MethodImplAttribute(MethodImplOptions.InternalCall)]
      public virtual extern void NextRecord();

      [DispId(2), MethodImplAttribute(MethodImplOptions.InternalCall)]
      public virtual extern void SaveChanges();

      [DispId(4), MethodImplAttribute(MethodImplOptions.InternalCall)]
      public virtual extern void UpdateFromBlock([In, MarshalAs(UnmanagedType.BStr)] string BlockName);

      /// <summary>
      /// SpecialName with the get_ prefix exposes a parameterized read-only property as a plain
      /// method, because C# cannot declare a named property that takes an argument; callers write
      /// get_ItemAsString(name) and receive the BSTR converted to a string, unlike the indexer
      /// below, which returns a VARIANT.
      /// </summary>
      [DispId(5), MethodImplAttribute(MethodImplOptions.InternalCall)]
      [SpecialName]
      [return: MarshalAs(UnmanagedType.BStr)]
      public virtual extern string get_ItemAsString(
         [In, MarshalAs(UnmanagedType.BStr)] string FieldName);


      [DispId(7), MethodImplAttribute(MethodImplOptions.InternalCall)]
      public virtual extern void FirstRecord();

      [DispId(9), MethodImplAttribute(MethodImplOptions.InternalCall)]
      [return: MarshalAs(UnmanagedType.BStr)]
      public virtual extern string RecordLock();

      [DispId(11), MethodImplAttribute(MethodImplOptions.InternalCall)]
      public virtual extern void SetUpdateQuery();

      [DispId(14), MethodImplAttribute(MethodImplOptions.InternalCall)]
      public virtual extern void SetWorkflowInfo(
         [In, MarshalAs(UnmanagedType.BStr)] string vWorkflowName, 
         [In, MarshalAs(UnmanagedType.BStr)] string vWorkflowState);

      [DispId(103), MethodImplAttribute(MethodImplOptions.InternalCall)]
      [return: MarshalAs(UnmanagedType.BStr)]
      public virtual extern string ErrorMessage();

      /// <summary>
      /// The returned interface pointer is wrapped as valbeRenEntityCollection, so the collection
      /// is a separate COM object with its own reference count, released when its own wrapper is
      /// released.
      /// </summary>
      [DispId(301), MethodImplAttribute(MethodImplOptions.InternalCall)]
      [return: MarshalAs(UnmanagedType.Interface)]
      public virtual extern valbeRenEntityCollection GetCollection(
         [In, MarshalAs(UnmanagedType.BStr)] string EntityName);
      /// <summary>
      /// These properties carry no DispId or marshaling attributes of their own and bind to the
      /// interface members they implement; DeleteRecord is write-only, and the string properties
      /// still cross as BSTRs, the default for COM interfaces.
      /// </summary>
      public virtual extern bool DeleteRecord { set; }
      public virtual extern string IdField { get; }
      public virtual extern string OrderBy { get; set; }
      public virtual extern int RecordCount { get; }
      public virtual extern int RecordID { get; }
      public virtual extern bool eof { get; }
      /// <summary>
      /// The indexer takes the field name as a BSTR and moves values as VARIANTs, so a read returns
      /// a boxed value whose runtime type is chosen by the COM side, and a write accepts any value
      /// the marshaler can wrap in a VARIANT.
      /// </summary>
      public virtual extern object this[[In, MarshalAs(UnmanagedType.BStr)] string FieldName] { get; set; }
   }

   /// <summary>
   /// The collection can be created directly through its CLSID or received from an entity's
   /// GetCollection; in both cases it is reached through the same wrapper type.
   /// </summary>
   [ComImport,
   GuidAttribute("73A02537-97E5-4FBE-8C9F-3CF4EDC53D4F"),
   TypeLibType(TypeLibTypeFlags.FCanCreate),
   ClassInterface(ClassInterfaceType.None)]
   public class valbeRenEntityCollectionClass : valbeRenEntityCollection, IeWareEntityCollection {
      /// <summary>
      /// Arg is an optional VARIANT: when a C# caller omits it, Type.Missing is passed and reaches
      /// COM as a missing-parameter VARIANT; Value also has a C# default, so both arguments can be
      /// left out.
      /// </summary>
      [DispId(1), MethodImplAttribute(MethodImplOptions.InternalCall)]
      [return: MarshalAs(UnmanagedType.Interface)]
      public virtual extern valbeRenEntity Add(
         [Optional, In, MarshalAs(UnmanagedType.Struct)] object Arg, 
         [In, MarshalAs(UnmanagedType.BStr)] string Value = "");

      /// <summary>
      /// Index crosses as a 32-bit integer by value; nothing here checks its base or range before
      /// the call.
      /// </summary>
      [DispId(2), MethodImplAttribute(MethodImplOptions.InternalCall)]
      public virtual extern void Delete(
         [In] int Index);

      [DispId(5), MethodImplAttribute(MethodImplOptions.InternalCall)]
      [return: MarshalAs(UnmanagedType.Interface)]
      public virtual extern valbeRenEntity GetFirst();

      [DispId(6), MethodImplAttribute(MethodImplOptions.InternalCall)]
      [return: MarshalAs(UnmanagedType.Interface)]
      public virtual extern valbeRenEntity GetNext();

      [DispId(7), MethodImplAttribute(MethodImplOptions.InternalCall)]
      [return: MarshalAs(UnmanagedType.Interface)]
      public virtual extern valbeRenEntity GetLast();

      [DispId(8), MethodImplAttribute(MethodImplOptions.InternalCall)]
      public virtual extern bool BOC();

      [DispId(9), MethodImplAttribute(MethodImplOptions.InternalCall)]
      public virtual extern bool EOC();
   }

   /// <summary>
   /// DefaultMember marks Name as the member that late-bound callers reach when they use the object
   /// without naming a member.
   /// </summary>
   [ComImport,
   GuidAttribute("E57E69E3-37A7-11D4-B269-0050DA36164A"),
   DefaultMember("Name"), 
   TypeLibType(TypeLibTypeFlags.FCanCreate),
   ClassInterface(ClassInterfaceType.None)]
   public class valbeRenEntryBlockClass : valbeRenEntryBlock, IeWareEntryBlock {
      /// <summary>
      /// Execute and LockData take the same optional VARIANT argument as Add above and return their
      /// result as a BSTR converted to a managed string.
      /// </summary>
      [DispId(1), MethodImplAttribute(MethodImplOptions.InternalCall)]
      [return: MarshalAs(UnmanagedType.BStr)]
      public virtual extern string Execute(
         [Optional, In, MarshalAs(UnmanagedType.Struct)] object Arg);

      [DispId(233), MethodImplAttribute(MethodImplOptions.InternalCall)]
      public virtual extern bool Validate();

      [DispId(-4)]
      [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalType = "System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=2.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")]
      [MethodImplAttribute(MethodImplOptions.InternalCall)]
      public virtual extern IEnumerator GetEnumerator();

      [DispId(588), MethodImplAttribute(MethodImplOptions.InternalCall)]
      [return: MarshalAs(UnmanagedType.BStr)]
      public virtual extern string LockData(
         [Optional, In, MarshalAs(UnmanagedType.Struct)] object Arg);

      [DispId(23), MethodImplAttribute(MethodImplOptions.InternalCall)]
      public virtual extern void RemoveLookup(
         [In, MarshalAs(UnmanagedType.BStr)] string Item);
      public virtual extern bool DisplayForm { get; set; }
   }

   /// <summary>
   /// Besides the members it shares with the entry and file blocks, this class adds, fetches and
   /// deletes child blocks, entries and buttons, looking them up by string arguments.
   /// </summary>
   [
      ComImport, 
      GuidAttribute("21413CB7-88E4-4537-9AC9-A233F2AA2DAA"), 
      TypeLibType(TypeLibTypeFlags.FCanCreate),
      ClassInterface(ClassInterfaceType.None)
   ]
   public class valbeRenEntryGroupBlockClass : valbeRenEntryGroupBlock, IeWareEntryGroupBlock {
      [DispId(1), MethodImplAttribute(MethodImplOptions.InternalCall)]
      [return: MarshalAs(UnmanagedType.BStr)]
      public virtual extern string Execute(
         [Optional, In, MarshalAs(UnmanagedType.Struct)] object Arg);

      [DispId(233), MethodImplAttribute(MethodImplOptions.InternalCall)]
      public virtual extern bool Validate();

      [DispId(-4)]
      [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalType = "System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=2.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")]
      [MethodImplAttribute(MethodImplOptions.InternalCall)]
      public virtual extern IEnumerator GetEnumerator();

      [DispId(588), MethodImplAttribute(MethodImplOptions.InternalCall)]
      [return: MarshalAs(UnmanagedType.BStr)]
      public virtual extern string LockData(
         [Optional, In, MarshalAs(UnmanagedType.Struct)] object Arg);

      /// <summary>
      /// NewBlock travels as a VARIANT, so any value the marshaler can wrap is accepted; when the
      /// caller omits Position, the C# compiler substitutes -1 from DefaultParameterValue.
      /// </summary>
      [DispId(521), MethodImplAttribute(MethodImplOptions.InternalCall)]
      [return: MarshalAs(UnmanagedType.Interface)]
      public virtual extern IeWareBlock AddBlock(
         [In, MarshalAs(UnmanagedType.Struct)] object NewBlock,
         [In, Optional, DefaultParameterValue(-1)] int Position);

      [DispId(522), MethodImplAttribute(MethodImplOptions.InternalCall)]
      [return: MarshalAs(UnmanagedType.Interface)]
      public virtual extern IeWareBlock GetBlock(
         [In, MarshalAs(UnmanagedType.BStr)] string BlockName);

      [DispId(526), MethodImplAttribute(MethodImplOptions.InternalCall)]
      public virtual extern void AddButton(
         [In, MarshalAs(UnmanagedType.BStr)] string ButtonString);

      [DispId(528), MethodImplAttribute(MethodImplOptions.InternalCall)]
      public virtual extern void DeleteBlock(
         [In, MarshalAs(UnmanagedType.BStr)] string BlockName);

      /// <summary>
      /// Example: AddEntry("x") compiles to AddEntry("x", -1, true), because DefaultParameterValue
      /// supplies -1 for Position and true for NewLine; the new entry comes back as an interface
      /// pointer wrapped in valbeRenEntryBlock.
      /// </summary>
      [DispId(5), MethodImplAttribute(MethodImplOptions.InternalCall)]
      [return: MarshalAs(UnmanagedType.Interface)]
      public virtual extern valbeRenEntryBlock AddEntry(
         [In, MarshalAs(UnmanagedType.Struct)] object EntryName,
         [In, Optional, DefaultParameterValue(-1)]int Position,
         [In, Optional, DefaultParameterValue(true)]bool NewLine);

      [DispId(6), MethodImplAttribute(MethodImplOptions.InternalCall)]
      [return: MarshalAs(UnmanagedType.Interface)]
      public virtual extern valbeRenEntryBlock GetEntry(
         [In, MarshalAs(UnmanagedType.BStr)] string EntryName);

      [DispId(7), MethodImplAttribute(MethodImplOptions.InternalCall)]
      public virtual extern void DeleteEntry(
         [In, MarshalAs(UnmanagedType.BStr)] string EntryName);
      public virtual extern bool DisplayForm { get; set; }
   }

   [
      ComImport, 
      GuidAttribute("8177CD3B-FFDD-11D3-8168-005004F658FC"), 
      DefaultMember("Name"), 
      ClassInterface(ClassInterfaceType.None),
      TypeLibType(TypeLibTypeFlags.FCanCreate)
   ]
   public class valbeRenFileBlockClass : valbeRenFileBlock, IeWareFileBlock {
      [DispId(1), MethodImplAttribute(MethodImplOptions.InternalCall)]
      [return: MarshalAs(UnmanagedType.BStr)]
      public virtual extern string Execute(
         [Optional, In, MarshalAs(UnmanagedType.Struct)] object Arg);

      [DispId(233), MethodImplAttribute(MethodImplOptions.InternalCall)]
      public virtual extern bool Validate();

      [DispId(-4)]
      [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalType = "System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=2.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")]
      [MethodImplAttribute(MethodImplOptions.InternalCall)]
      public virtual extern IEnumerator GetEnumerator();

      [DispId(588), MethodImplAttribute(MethodImplOptions.InternalCall)]
      [return: MarshalAs(UnmanagedType.BStr)]
      public virtual extern string LockData(
         [Optional, In, MarshalAs(UnmanagedType.Struct)] object Arg);
      /// <summary>
      /// These properties carry no marshaling attributes, so their strings cross as BSTRs and their
      /// bools use the interop default for COM interfaces.
      /// </summary>
      public virtual extern bool DisplayForm { get; set; }
      public virtual extern string DirectoryPath { get; set; }
      public virtual extern string FileName { get; set; }
      public virtual extern bool ProperCase { get; set; }
      public virtual extern bool Translate { get; set; }
   }

   /// <summary>
   /// Unlike the other block classes, this one declares no enumerator, Execute or DisplayForm; its
   /// three methods only pass numbers and strings to the COM object.
   /// </summary>
   [ComImport,
   GuidAttribute("024395C2-275B-11D5-A96A-005004A81B13"),
   TypeLibType(TypeLibTypeFlags.FCanCreate),
   ClassInterface(ClassInterfaceType.None)]
   public class valbeRenGraphic3dBlockClass : valbeRenGraphic3dBlock, IeWareGraphic3dBlock {
      /// <summary>
      /// Value is marked Optional but has no DefaultParameterValue, so a C# caller that omits it
      /// passes default(int), which is 0, and the COM side cannot tell that from an explicit 0.
      /// </summary>
      [DispId(1), MethodImplAttribute(MethodImplOptions.InternalCall)]
      [return: MarshalAs(UnmanagedType.BStr)]
      public virtual extern string ViewPoint(
         [In, MarshalAs(UnmanagedType.BStr)] string Mode, 
         [Optional, In]int Value);

      /// <summary>
      /// MoveTo3d and LineTo3d share one shape: three doubles passed by value and a bool result
      /// produced entirely by the COM object.
      /// </summary>
      [DispId(2), MethodImplAttribute(MethodImplOptions.InternalCall)]
      public virtual extern bool MoveTo3d(
         [In] double X, 
         [In] double Y, 
         [In] double Z);

      [DispId(3), MethodImplAttribute(MethodImplOptions.InternalCall)]
      public virtual extern bool LineTo3d(
         [In] double X, 
         [In] double Y, 
         [In] double Z);
   }
}
