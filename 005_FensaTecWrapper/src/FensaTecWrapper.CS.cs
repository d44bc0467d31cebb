/*
 * Exposes six COM classes to .NET code. Constructing any of them with new makes the runtime create
 * the COM object registered under that class's Guid. Every method is extern with no managed body,
 * so each call is forwarded through the runtime-callable wrapper to that object. Strings cross as
 * BSTRs, object arguments as VARIANTs or IDispatch pointers, and interface results come back
 * wrapped as managed interface references. No fields exist on the managed side, so any state
 * shared between calls lives in the COM object.
 */
namespace FensaTec.Wrapper
{
    using System;
    using System.Runtime.InteropServices;
    using System.Runtime.CompilerServices;
    using SecurityAttribute = System.Security.Permissions.SecurityAttribute;
    using SecurityAction = System.Security.Permissions.SecurityAction;

    /// <summary>
    /// ComImport with this Guid makes new valbeRenSelfServiceClass() create the COM object with
    /// that CLSID. ClassInterface None means no extra class interface is generated, so the members
    /// are reached through the two interfaces listed.
    /// </summary>
    [
        Guid("13B5A4E1-3741-4E85-A448-8784993E239B"), 
        ComImport(), 
        TypeLibType(TypeLibTypeFlags.FCanCreate), 
        ClassInterface(ClassInterfaceType.None)
    ]
    public class valbeRenSelfServiceClass : IeWareSelfService, valbeRenSelfService
    {
        /// <summary>
        /// The result is an IDispatch pointer typed as object, so callers use it through late
        /// binding such as dynamic or reflection rather than a typed interface.
        /// </summary>
        [
            MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), 
            DispId(1)
        ]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        public virtual extern object GetBlock([MarshalAs(UnmanagedType.BStr), In] string BlockName);
        /// <summary>
        /// Callers may omit MachineName because it is marked Optional. The returned interface
        /// pointer is wrapped so it can be used as valbeRenRecord directly.
        /// </summary>
        [
            DispId(3), 
            MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)
        ]
        [return: MarshalAs(UnmanagedType.Interface)]
        public virtual extern valbeRenRecord CreateRecord([MarshalAs(UnmanagedType.BStr), In] string TableName, [MarshalAs(UnmanagedType.BStr), Optional, In] string MachineName);
        [
            MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), 
            DispId(4)
        ]
        [return: MarshalAs(UnmanagedType.Interface)]
        public virtual extern valbeRenRecord FindRecord([MarshalAs(UnmanagedType.BStr), In] string TableName, [MarshalAs(UnmanagedType.BStr), In] string QueryString);
        /// <summary>
        /// SQL crosses as a BSTR with no processing on the managed side, and Database is optional
        /// as in the other database-scoped calls here.
        /// </summary>
        [
            DispId(5), 
            MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)
        ]
        [return: MarshalAs(UnmanagedType.Interface)]
        public virtual extern valbeRenQuery CreateQueryObj([MarshalAs(UnmanagedType.BStr), In] string SQL, [MarshalAs(UnmanagedType.BStr), Optional, In] string Database);
        [
            DispId(102), 
            MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)
        ]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string GetTrans([MarshalAs(UnmanagedType.BStr), In] string vFamily, [MarshalAs(UnmanagedType.BStr), In] string vCaption);
        /// <summary>
        /// Both arguments are optional and nothing is returned, so a failing HRESULT from the COM
        /// object surfaces as a .NET exception rather than a return value.
        /// </summary>
        [
            MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), 
            DispId(66)
        ]
        public virtual extern void RefreshMetadata([MarshalAs(UnmanagedType.BStr), Optional, In] string Family, [MarshalAs(UnmanagedType.BStr), Optional, In] string Database);
        [
            DispId(800), 
            MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)
        ]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        public virtual extern object CreateEntity([MarshalAs(UnmanagedType.BStr), In] string TableName);
        /// <summary>
        /// Value is marshaled as a VARIANT because of UnmanagedType.Struct on an object parameter.
        /// Any VARIANT-convertible value can be passed, for example an int 42 or a string.
        /// </summary>
        [
            DispId(801), 
            MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)
        ]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        public virtual extern object FindEntity([MarshalAs(UnmanagedType.BStr), In] string TableName, [MarshalAs(UnmanagedType.BStr), In] string FieldName, [MarshalAs(UnmanagedType.Struct), In] object Value);
        /// <summary>
        /// Script crosses as a BSTR and Context as a VARIANT. The result is wrapped as a
        /// valbeRenCustomRecord interface.
        /// </summary>
        [
            DispId(36), 
            MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)
        ]
        [return: MarshalAs(UnmanagedType.Interface)]
        public virtual extern valbeRenCustomRecord CreateCustomRecord([MarshalAs(UnmanagedType.BStr), In] string Script, [MarshalAs(UnmanagedType.Struct), In] object Context);
        /// <summary>
        /// BeginTrans, CommitTrans and RollBackTrans use the consecutive DispIds 0x1021 to 0x1023.
        /// Each takes only an optional Database and returns nothing, so errors from these calls
        /// reach the caller as exceptions.
        /// </summary>
        [
            MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), 
            DispId(0x1021)
        ]
        public virtual extern void BeginTrans([MarshalAs(UnmanagedType.BStr), Optional, In] string Database);
        [
            DispId(0x1022), 
            MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)
        ]
        public virtual extern void CommitTrans([MarshalAs(UnmanagedType.BStr), Optional, In] string Database);
        [
            DispId(0x1023), 
            MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)
        ]
        public virtual extern void RollBackTrans([MarshalAs(UnmanagedType.BStr), Optional, In] string Database);
        /// <summary>
        /// GroupName is optional, and the page comes back as a BSTR converted to a managed string.
        /// </summary>
        [
            DispId(62), 
            MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)
        ]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string GetPage([MarshalAs(UnmanagedType.BStr), Optional, In] string GroupName);
        /// <summary>
        /// Content is handed over as one BSTR, and nothing comes back to show the outcome except an
        /// exception on a failing HRESULT.
        /// </summary>
        [
            MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), 
            DispId(72)
        ]
        public virtual extern void AddContent([MarshalAs(UnmanagedType.BStr), In] string Content);
        /// <summary>
        /// All six parameters are optional, so a caller can pass only ATableName. The connection
        /// values, APassword included, cross as plain BSTRs. The int result needs no MarshalAs.
        /// </summary>
        [
            DispId(73), 
            MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)
        ]
        public virtual extern int GetNextId([MarshalAs(UnmanagedType.BStr), Optional, In] string ATableName, [MarshalAs(UnmanagedType.BStr), Optional, In] string ADriver, [MarshalAs(UnmanagedType.BStr), Optional, In] string AServer, [MarshalAs(UnmanagedType.BStr), Optional, In] string ADatabaseName, [MarshalAs(UnmanagedType.BStr), Optional, In] string ALogin, [MarshalAs(UnmanagedType.BStr), Optional, In] string APassword);
        /// <summary>
        /// Three BSTR inputs and a bool go in, and one BSTR comes back. The first three parameters
        /// match those of EndSSSession.
        /// </summary>
        [
            MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), 
            DispId(11)
        ]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string Init([MarshalAs(UnmanagedType.BStr), In] string QueryString, [MarshalAs(UnmanagedType.BStr), In] string ContentString, [MarshalAs(UnmanagedType.BStr), In] string Cookie, [In] bool UseCookies);
        /// <summary>
        /// get_VisitorInfo and set_VisitorInfo share DispId 14 because they are the get and put
        /// halves of one property indexed by FieldName. COM tells them apart by invoke kind, not by
        /// DispId.
        /// </summary>
        [
            MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), 
            DispId(14)
        ]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string get_VisitorInfo([MarshalAs(UnmanagedType.BStr), In] string FieldName);
        [
            DispId(14), 
            MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)
        ]
        public virtual extern void set_VisitorInfo([MarshalAs(UnmanagedType.BStr), In] string FieldName, [MarshalAs(UnmanagedType.BStr), In] string Value);
        /// <summary>
        /// Takes the same QueryString, ContentString and Cookie strings as Init, without the
        /// UseCookies flag, and returns a BSTR.
        /// </summary>
        [
            DispId(6), 
            MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)
        ]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string EndSSSession([MarshalAs(UnmanagedType.BStr), In] string QueryString, [MarshalAs(UnmanagedType.BStr), In] string ContentString, [MarshalAs(UnmanagedType.BStr), In] string Cookie);
    }

    /// <summary>
    /// A second COM class with its own CLSID, created the same way. It exposes a single operation.
    /// </summary>
    [
        Guid("00539332-F4DF-11D3-B213-0050DA36164A"), 
        ComImport(), 
        TypeLibType(TypeLibTypeFlags.FCanCreate), 
        ClassInterface(ClassInterfaceType.None)
    ]
    public class valbeRenSelfServiceProfileUpdateClass : IeWareSelfServiceProfileUpdate, valbeRenSelfServiceProfileUpdate
    {
        /// <summary>
        /// Unlike the members of the other classes here, this method carries no DispId. All three
        /// arguments are BSTRs and nothing is returned.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void SelfServiceProfileUpdate([MarshalAs(UnmanagedType.BStr), In] string Cookie, [MarshalAs(UnmanagedType.BStr), In] string Url, [MarshalAs(UnmanagedType.BStr), In] string ipAddress);
    }

    /// <summary>
    /// Wraps a COM string list. Index and Value are both strings, so entries are keyed by text
    /// rather than by position.
    /// </summary>
    [
        Guid("A264DED4-B1D1-40B5-A13B-5E8662A258E2"), 
        ComImport(), 
        TypeLibType(TypeLibTypeFlags.FCanCreate), 
        ClassInterface(ClassInterfaceType.None)
    ]
    public class valbeRenStringListClass : IeWareStringList, valbeRenStringList
    {
        /// <summary>
        /// Index and Value cross as BSTRs. Adding returns nothing, so the outcome shows only as an
        /// exception on failure.
        /// </summary>
        [
            DispId(1), 
            MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)
        ]
        public virtual extern void Add([MarshalAs(UnmanagedType.BStr), In] string Index, [MarshalAs(UnmanagedType.BStr), In] string Value);
        /// <summary>
        /// Both out parameters are filled by the COM object as BSTRs and converted to managed
        /// strings. Read them together with the bool that comes back from the same call.
        /// </summary>
        [
            MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), 
            DispId(2)
        ]
        public virtual extern bool Get([MarshalAs(UnmanagedType.BStr)] out string Index, [MarshalAs(UnmanagedType.BStr)] out string Value);
    }

    /// <summary>
    /// COM class whose members take integer target ids and return a query object. It is created
    /// through its CLSID like the others.
    /// </summary>
    [
        TypeLibType(TypeLibTypeFlags.FCanCreate), 
        Guid("7E0C3F54-0369-43F5-937F-E4C3AE5ED584"), 
        ClassInterface(ClassInterfaceType.None), 
        ComImport()
    ]
    public class valbeRenTargetListBlockClass : IeWareTargetListBlock, valbeRenTargetListBlock
    {
        /// <summary>
        /// Save reports its result as a bool rather than through an exception alone, so callers
        /// should check the returned value.
        /// </summary>
        [
            DispId(9), 
            MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)
        ]
        public virtual extern bool Save();
        /// <summary>
        /// Include and Exclude take a plain int ATargetID and return nothing. They use DispIds 10
        /// and 11, next to Save and Retrieve.
        /// </summary>
        [
            MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), 
            DispId(10)
        ]
        public virtual extern void Include([In] int ATargetID);
        [
            MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), 
            DispId(11)
        ]
        public virtual extern void Exclude([In] int ATargetID);
        /// <summary>
        /// Retrieve hands back an valbeRenQuery interface rather than raw data.
        /// </summary>
        [
            MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), 
            DispId(12)
        ]
        [return: MarshalAs(UnmanagedType.Interface)]
        public virtual extern valbeRenQuery Retrieve();
    }

    /// <summary>
    /// COM class managing a collection of target list fields, created through its CLSID.
    /// </summary>
    [
        ComImport(), 
        TypeLibType(TypeLibTypeFlags.FCanCreate), 
        Guid("5EEC26A0-287B-45AB-AB5E-6709D5476165"), 
        ClassInterface(ClassInterfaceType.None)
    ]
    public class valbeRenTargetListFieldsClass : IeWareTargetListFields, valbeRenTargetListFields
    {
        /// <summary>
        /// New returns an valbeRenTargetListField interface. Delete removes an entry by integer Index.
        /// </summary>
        [
            DispId(4), 
            MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)
        ]
        [return: MarshalAs(UnmanagedType.Interface)]
        public virtual extern valbeRenTargetListField New();
        [
            MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), 
            DispId(1)
        ]
        public virtual extern void Delete([In] int Index);
    }

    /// <summary>
    /// COM class whose operations exchange MSXML2 node lists instead of strings, so callers need
    /// the MSXML2 interop types to build arguments.
    /// </summary>
    [
        TypeLibType(TypeLibTypeFlags.FCanCreate), 
        Guid("1E4EFC95-B4C3-4FF5-98F9-6C711D7F50AD"), 
        ClassInterface(ClassInterfaceType.None), 
        ComImport()
    ]
    public class valbeRenWebServiceClass : IeWareWebService, valbeRenWebService
    {
        /// <summary>
        /// The argument and the result are MSXML2.IXMLDOMNodeList interface pointers, passed as
        /// interfaces rather than serialized text.
        /// </summary>
        [
            MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), 
            DispId(1)
        ]
        [return: MarshalAs(UnmanagedType.Interface)]
        public virtual extern MSXML2.IXMLDOMNodeList Read([MarshalAs(UnmanagedType.Interface), In] MSXML2.IXMLDOMNodeList ID);
        /// <summary>
        /// Create takes a node list and returns another node list, so its result can be read with
        /// the same MSXML2 calls as Read.
        /// </summary>
        [
            MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), 
            DispId(2)
        ]
        [return: MarshalAs(UnmanagedType.Interface)]
        public virtual extern MSXML2.IXMLDOMNodeList Create([MarshalAs(UnmanagedType.Interface), In] MSXML2.IXMLDOMNodeList Document);
        /// <summary>
        /// Update and Delete return bool rather than a node list, so their outcome is a single flag
        /// beside any exception.
        /// </summary>
        [
            DispId(3), 
            MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)
        ]
        public virtual extern bool Update([MarshalAs(UnmanagedType.Interface), In] MSXML2.IXMLDOMNodeList Document);
        [
            DispId(4), 
            MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)
        ]
        public virtual extern bool Delete([MarshalAs(UnmanagedType.Interface), In] MSXML2.IXMLDOMNodeList ID);
    }
}
