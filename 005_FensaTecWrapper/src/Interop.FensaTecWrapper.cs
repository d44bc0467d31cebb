/*
 * Declares managed views of COM interfaces and enumerations so that .NET code can call into a COM
 * component through the runtime's interop layer. Every method is marked InternalCall and has no
 * managed body. The runtime routes each call through the COM object's vtable, or, for dual
 * interfaces, also through IDispatch by DispId. It converts strings to and from BSTRs and object
 * parameters to VARIANTs. Interface pointers such as valbeRenRecord and valbeRenQuery come back
 * typed, so results from one member can be used directly. Because these are ComImport
 * declarations, member order, GUIDs, DispIds and enum values have to match the component's type
 * library.
 */
namespace FensaTec.Wrapper {
    using System;
    using System.Runtime.InteropServices;


    /// <summary>
    ///IeWareSelfService Interface
    /// </summary>
    [System.Runtime.InteropServices.GuidAttribute("9e14267a-ca5e-4517-b94b-86fd2d126d9c")]
    [System.Runtime.InteropServices.ComImport()]
    [System.Runtime.InteropServices.TypeLibTypeAttribute(System.Runtime.InteropServices.TypeLibTypeFlags.FNonExtensible | System.Runtime.InteropServices.TypeLibTypeFlags.FDual)]
    public interface IeWareSelfService : IeWare {
        
        /// <summary>
        /// Returns an IDispatch object rather than a typed interface, so callers get only
        /// late-bound access to it unless they cast it to an imported interface the object
        /// implements. No method in this file sets PreserveSig, so a failing HRESULT from any call
        /// is raised as an exception, and the declared return value is the COM retval parameter.
        /// The members inherited from IeWare come first in the vtable, and the slots declared here
        /// follow them.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(1)]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.IDispatch)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        object GetBlock([System.Runtime.InteropServices.In(), System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string BlockName);
        
        /// <summary>
        /// MachineName is Optional, so callers written against COM may omit it. It is still
        /// marshalled as a BStr like TableName. The result is an interface pointer typed as
        /// valbeRenRecord, not an IDispatch object.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(3)]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        valbeRenRecord CreateRecord([System.Runtime.InteropServices.In(), System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string TableName, [System.Runtime.InteropServices.Optional()] [System.Runtime.InteropServices.In(), System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string MachineName);
        
        /// <summary>
        /// Unlike CreateRecord, both arguments are required BStrs. The record comes back as the
        /// typed valbeRenRecord interface, so the result can be used without casting.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(4)]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        valbeRenRecord FindRecord([System.Runtime.InteropServices.In(), System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string TableName, [System.Runtime.InteropServices.In(), System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string QueryString);
        
        /// <summary>
        /// SQL is required and Database is optional. The returned valbeRenQuery is the same
        /// interface type that IeWareTargetListBlock.Retrieve returns, so code that consumes query
        /// objects can accept either source.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(5)]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        valbeRenQuery CreateQueryObj([System.Runtime.InteropServices.In(), System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string SQL, [System.Runtime.InteropServices.Optional()] [System.Runtime.InteropServices.In(), System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string Database);
        
        /// <summary>
        /// Takes two BStrs and returns one. The runtime copies the returned BSTR into a managed
        /// string and frees the native one, so the caller holds only the managed copy.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(102)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)]
        string GetTrans([System.Runtime.InteropServices.In(), System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string vFamily, [System.Runtime.InteropServices.In(), System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string vCaption);
        
        /// <summary>
        /// Both arguments are optional BStrs and nothing is returned, so success shows only as the
        /// absence of an exception.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(66)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void RefreshMetadata([System.Runtime.InteropServices.Optional()] [System.Runtime.InteropServices.In(), System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string Family, [System.Runtime.InteropServices.Optional()] [System.Runtime.InteropServices.In(), System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string Database);
        
        /// <summary>
        /// Returns IDispatch, like GetBlock, whereas CreateRecord at DispId 3 returns the typed
        /// valbeRenRecord. The two creation calls are separate COM members with different result
        /// types.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(800)]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.IDispatch)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        object CreateEntity([System.Runtime.InteropServices.In(), System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string TableName);
        
        /// <summary>
        /// Value is marshalled as a VARIANT (UnmanagedType.Struct), so a boxed int, string or other
        /// value the interop layer can convert may be passed. A type it cannot convert fails at the
        /// call, before the component sees it.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(801)]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.IDispatch)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        object FindEntity([System.Runtime.InteropServices.In(), System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string TableName, [System.Runtime.InteropServices.In(), System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string FieldName, [System.Runtime.InteropServices.In(), System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] object Value);
        
        /// <summary>
        /// Context is passed as a VARIANT, as Value is in FindEntity. Script is a BStr. The result
        /// is typed as the valbeRenCustomRecord interface.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(36)]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        valbeRenCustomRecord CreateCustomRecord([System.Runtime.InteropServices.In(), System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string Script, [System.Runtime.InteropServices.In(), System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] object Context);
        
        /// <summary>
        /// BeginTrans, CommitTrans and RollBackTrans take the same optional Database BStr and
        /// occupy consecutive DispIds, 4129 to 4131. These declarations keep no state, so nothing
        /// here ties a begin to its commit or rollback; matching them is up to the caller.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(4129)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void BeginTrans([System.Runtime.InteropServices.Optional()] [System.Runtime.InteropServices.In(), System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string Database);
        
        /// <summary>
        /// Declared with no return value, so a failed commit reaches the caller only as an
        /// exception built from the HRESULT.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(4130)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void CommitTrans([System.Runtime.InteropServices.Optional()] [System.Runtime.InteropServices.In(), System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string Database);
        
        /// <summary>
        /// Same signature as BeginTrans and CommitTrans. Its DispId of 4131 must stay distinct from
        /// theirs, or late-bound callers would reach the wrong member.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(4131)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void RollBackTrans([System.Runtime.InteropServices.Optional()] [System.Runtime.InteropServices.In(), System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string Database);
        
        /// <summary>
        /// GroupName is optional. The page comes back as a single BStr that is converted to a
        /// managed string.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(62)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)]
        string GetPage([System.Runtime.InteropServices.Optional()] [System.Runtime.InteropServices.In(), System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string GroupName);
        
        /// <summary>
        /// Unlike GetPage, it takes required text and returns nothing, so any failure arrives only
        /// as an exception.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(72)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void AddContent([System.Runtime.InteropServices.In(), System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string Content);
        
        /// <summary>
        /// All six arguments are optional BStrs, so a caller may pass none, some or all of them.
        /// The result is a 32-bit int; any limit on its range is set by the component, not by this
        /// declaration.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(73)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        int GetNextId([System.Runtime.InteropServices.Optional()] [System.Runtime.InteropServices.In(), System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string ATableName, [System.Runtime.InteropServices.Optional()] [System.Runtime.InteropServices.In(), System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string ADriver, [System.Runtime.InteropServices.Optional()] [System.Runtime.InteropServices.In(), System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string AServer, [System.Runtime.InteropServices.Optional()] [System.Runtime.InteropServices.In(), System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string ADatabaseName, [System.Runtime.InteropServices.Optional()] [System.Runtime.InteropServices.In(), System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string ALogin, [System.Runtime.InteropServices.Optional()] [System.Runtime.InteropServices.In(), System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string APassword);
        
        /// <summary>
        /// Takes three required BStrs and a bool and returns a BStr. Under default COM interop
        /// marshalling the bool travels as a VARIANT_BOOL, so true arrives as -1 and false as 0 on
        /// the native side. EndSSSession at DispId 6 takes the same three strings without the flag.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(11)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)]
        string Init([System.Runtime.InteropServices.In(), System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string QueryString, [System.Runtime.InteropServices.In(), System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string ContentString, [System.Runtime.InteropServices.In(), System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string Cookie, [System.Runtime.InteropServices.In()] bool UseCookies);
        
        /// <summary>
        /// get_VisitorInfo and set_VisitorInfo share DispId 14 and are marked SpecialName because
        /// together they form one COM property indexed by FieldName. C# cannot declare a named
        /// indexed property, so it appears here as two methods, while late-bound callers see a
        /// single property with get and put.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(14)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)]
        [System.Runtime.CompilerServices.SpecialName]
        string get_VisitorInfo([System.Runtime.InteropServices.In(), System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string FieldName);
        
        /// <summary>
        /// The key comes first and the value second, matching the put accessor. Swapping the
        /// arguments at a call site would store FieldName as the value without any error from the
        /// marshaller.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(14)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.CompilerServices.SpecialName]
        void set_VisitorInfo([System.Runtime.InteropServices.In(), System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string FieldName, [System.Runtime.InteropServices.In(), System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string Value);
        
        /// <summary>
        /// Takes the same QueryString, ContentString and Cookie strings as Init, but no UseCookies
        /// flag, and returns a BStr.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(6)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)]
        string EndSSSession([System.Runtime.InteropServices.In(), System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string QueryString, [System.Runtime.InteropServices.In(), System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string ContentString, [System.Runtime.InteropServices.In(), System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string Cookie);
    }
    
    /// <summary>
    ///IeWareSelfServiceProfileUpdate Interface
    /// </summary>
    [System.Runtime.InteropServices.InterfaceTypeAttribute(System.Runtime.InteropServices.ComInterfaceType.InterfaceIsIUnknown)]
    [System.Runtime.InteropServices.GuidAttribute("00539330-F4DF-11D3-B213-0050DA36164A")]
    [System.Runtime.InteropServices.ComImport()]
    public interface IeWareSelfServiceProfileUpdate {
        
        /// <summary>
        /// This interface is IUnknown-based rather than dual, so it has no DispIds and cannot be
        /// called late-bound through IDispatch. The runtime reaches this method only by its vtable
        /// slot, the first after IUnknown's three, so declaring another member above it would shift
        /// the slot and misroute calls. All three strings are marshalled as BStrs.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void SelfServiceProfileUpdate([System.Runtime.InteropServices.In(), System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string Cookie, [System.Runtime.InteropServices.In(), System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string Url, [System.Runtime.InteropServices.In(), System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string ipAddress);
    }
    
    /// <summary>
    ///IeWareStringList Interface
    /// </summary>
    [System.Runtime.InteropServices.GuidAttribute("302bb060-92c3-4c0a-9ae3-d47e60b225e7")]
    [System.Runtime.InteropServices.ComImport()]
    [System.Runtime.InteropServices.TypeLibTypeAttribute(System.Runtime.InteropServices.TypeLibTypeFlags.FDual | System.Runtime.InteropServices.TypeLibTypeFlags.FNonExtensible)]
    public interface IeWareStringList {
        
        /// <summary>
        /// Both Index and Value are input BStrs. Get below returns the same kind of pair as out
        /// parameters.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(1)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void Add([System.Runtime.InteropServices.In(), System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string Index, [System.Runtime.InteropServices.In(), System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string Value);
        
        /// <summary>
        /// Both parameters are out BStrs, so the caller supplies no input and reads the pair after
        /// the call; the runtime converts each returned BSTR to a managed string and frees the
        /// native one. The bool result is marshalled as a VARIANT_BOOL.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(2)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        bool Get([System.Runtime.InteropServices.Out(), System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] out string Index, [System.Runtime.InteropServices.Out(), System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] out string Value);
    }
    
    /// <summary>
    ///IeWareTargetListBlock Interface
    /// </summary>
    [System.Runtime.InteropServices.GuidAttribute("03e826fc-6d12-428e-b074-294346d00565")]
    [System.Runtime.InteropServices.ComImport()]
    [System.Runtime.InteropServices.TypeLibTypeAttribute(System.Runtime.InteropServices.TypeLibTypeFlags.FDual | System.Runtime.InteropServices.TypeLibTypeFlags.FNonExtensible)]
    public interface IeWareTargetListBlock {
        
        /// <summary>
        /// Returns a bool rather than void, so a failure can surface either as false or as an
        /// exception from a failing HRESULT, and callers need to handle both.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(9)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        bool Save();
        
        /// <summary>
        /// Include and Exclude each take a single int target ID, marshalled as a 32-bit value, and
        /// neither returns anything.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(10)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void Include([System.Runtime.InteropServices.In()] int ATargetID);
        
        /// <summary>
        /// Has the same signature as Include but a separate DispId, 11.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(11)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void Exclude([System.Runtime.InteropServices.In()] int ATargetID);
        
        /// <summary>
        /// The result is typed as the valbeRenQuery interface, the same type CreateQueryObj returns.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(12)]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        valbeRenQuery Retrieve();
    }
    
    /// <summary>
    ///IeWareTargetListFields Interface
    /// </summary>
    [System.Runtime.InteropServices.GuidAttribute("306b1879-6fcc-49eb-a67a-9641913758b4")]
    [System.Runtime.InteropServices.ComImport()]
    [System.Runtime.InteropServices.TypeLibTypeAttribute(System.Runtime.InteropServices.TypeLibTypeFlags.FDual | System.Runtime.InteropServices.TypeLibTypeFlags.FNonExtensible)]
    public interface IeWareTargetListFields {
        
        /// <summary>
        /// Takes no arguments and returns the new entry as a typed valbeRenTargetListField. Its
        /// DispId is 4 while Delete's is 1. DispIds affect only IDispatch calls, and vtable slots
        /// follow declaration order, so New must stay declared before Delete.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(4)]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        valbeRenTargetListField New();

        /// <summary>
        /// Index is a plain 32-bit int. Whether it counts from zero or one is decided by the
        /// component, not by this declaration.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(1)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void Delete([System.Runtime.InteropServices.In()] int Index);
    }
    
    /// <summary>
    ///IeWareWebService Interface
    /// </summary>
    [System.Runtime.InteropServices.GuidAttribute("c381b436-c311-4a5e-81f6-46b6f37e60a9")]
    [System.Runtime.InteropServices.TypeLibTypeAttribute(System.Runtime.InteropServices.TypeLibTypeFlags.FDual | System.Runtime.InteropServices.TypeLibTypeFlags.FNonExtensible)]
    [System.Runtime.InteropServices.ComImport()]
    public interface IeWareWebService {
        
        /// <summary>
        /// The argument and the result are both MSXML2 IXMLDOMNodeList interface pointers passed by
        /// reference, not serialised. The node objects are therefore shared with the component, and
        /// changes either side makes to them are visible to the other.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(1)]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        MSXML2.IXMLDOMNodeList Read([System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)] MSXML2.IXMLDOMNodeList ID);
        
        /// <summary>
        /// Takes and returns node lists in the same way as Read, with Document as the input.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(2)]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        MSXML2.IXMLDOMNodeList Create([System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)] MSXML2.IXMLDOMNodeList Document);
        
        /// <summary>
        /// Update and Delete return a bool, marshalled as a VARIANT_BOOL, instead of a node list.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(3)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        bool Update([System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)] MSXML2.IXMLDOMNodeList Document);
        
        /// <summary>
        /// DispIds are scoped to their interface, so this Delete at DispId 4 does not clash with
        /// IeWareTargetListFields.Delete at DispId 1.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(4)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        bool Delete([System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)] MSXML2.IXMLDOMNodeList ID);
    }
    
    /// <summary>
    ///TxActiveFormBorderStyle
    /// </summary>
    [System.Runtime.InteropServices.GuidAttribute("CA200074-CDFA-4EFE-9FEB-C6E7DD3F7796")]
    public enum TxActiveFormBorderStyle {
        
        /// <summary>
        /// The explicit values are what crosses COM as 32-bit integers, so renumbering them would
        /// change meaning on the native side. Casting an int outside 0 to 3, such as 7, to this
        /// enum yields an unnamed value rather than an error.
        /// </summary>
        afbNone = 0,
        
        afbSingle = 1,
        
        afbSunken = 2,
        
        afbRaised = 3,
    }
    
    /// <summary>
    ///TxMouseButton
    /// </summary>
    [System.Runtime.InteropServices.GuidAttribute("C62851B8-DC21-4A78-A895-BCEB2E341CD9")]
    public enum TxMouseButton {
        
        /// <summary>
        /// Values start at zero, so default(TxMouseButton) is mbLeft, and an uninitialised field of
        /// this type reads as mbLeft.
        /// </summary>
        mbLeft = 0,
        
        mbRight = 1,
        
        mbMiddle = 2,
    }
    
    /// <summary>
    ///TxPrintScale
    /// </summary>
    [System.Runtime.InteropServices.GuidAttribute("2A279775-1D9F-4A65-BA1A-5E7F32A66EB4")]
    public enum TxPrintScale {
        
        /// <summary>
        /// poNone is 0 and is therefore the default value of TxPrintScale. The three members run
        /// contiguously from 0 to 2.
        /// </summary>
        poNone = 0,
        
        poProportional = 1,
        
        poPrintToFit = 2,
    }
}
