/*
 * Declares a managed view of a COM coclass, identified by the GUID below, so .NET code can create
 * the native object and call its members. No member has a body, so every call crosses into the
 * component. Each method carries a DispId and MarshalAs rules that fix how data travels: strings
 * go as BSTR, objects come back as IDispatch or typed interface pointers, and object arguments go
 * as VARIANT. The class holds no state of its own. Any link between calls, such as a name passed
 * to one method and reused by another, lives inside the component.
 */
namespace FensaTec.Wrapper
{
    using System.Runtime.InteropServices;

    /// <summary>
    /// ClassInterfaceType.None means no class interface is generated, so callers reach these
    /// members through the implemented interfaces. ComImport with the Guid lets the runtime create
    /// the native object when new is called, and FCanCreate marks the type as creatable in the type
    /// library.
    /// </summary>
    [ClassInterface(ClassInterfaceType.None)]
    [Guid("D536D996-4389-49C6-8C56-F218280A13EC")]
    [ComImport]
    [TypeLibType(TypeLibTypeFlags.FCanCreate)]
    public class valbeRenBaseClass : IeWareBase, valbeRenBase
    {
        /// <summary>
        /// Returns the IDispatch pointer wrapped as a plain object, so callers need late binding or
        /// a cast to a known interface to use it. The block name is sent as a BSTR.
        /// </summary>
        [DispId(1)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        public virtual extern object GetBlock(
            [In, MarshalAs(UnmanagedType.BStr)] string BlockName);

        /// <summary>
        /// MachineName is marked Optional in metadata. The result is marshaled as an interface
        /// pointer typed as valbeRenRecord, unlike the untyped IDispatch result of GetBlock.
        /// </summary>
        [DispId(3)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public virtual extern valbeRenRecord CreateRecord(
            [In, MarshalAs(UnmanagedType.BStr)] string TableName,
            [In, Optional, MarshalAs(UnmanagedType.BStr)] string MachineName);

        /// <summary>
        /// Both arguments are required BSTRs. QueryString is passed through unchanged, so its
        /// syntax is whatever the component accepts.
        /// </summary>
        [DispId(4)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public virtual extern valbeRenRecord FindRecord(
            [In, MarshalAs(UnmanagedType.BStr)] string TableName,
            [In, MarshalAs(UnmanagedType.BStr)] string QueryString);

        [DispId(5)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public virtual extern valbeRenQuery CreateQueryObj(
            [In, MarshalAs(UnmanagedType.BStr)] string SQL,
            [In, Optional, MarshalAs(UnmanagedType.BStr)] string Database);

        /// <summary>
        /// DispIds are not sequential across the class (102 here, 66 and 800 nearby), so a new
        /// member must use the exact id the component publishes rather than the next free number.
        /// </summary>
        [DispId(102)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string GetTrans(
            [In, MarshalAs(UnmanagedType.BStr)] string vFamily,
            [In, MarshalAs(UnmanagedType.BStr)] string vCaption);

        [DispId(66)]
        public virtual extern void RefreshMetadata(
            [In, Optional, MarshalAs(UnmanagedType.BStr)] string Family,
            [In, Optional, MarshalAs(UnmanagedType.BStr)] string Database);

        /// <summary>
        /// CreateEntity and FindEntity return IDispatch objects, like GetBlock, rather than the
        /// typed interfaces returned by CreateRecord and FindRecord.
        /// </summary>
        [DispId(800)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        public virtual extern object CreateEntity(
            [In, MarshalAs(UnmanagedType.BStr)] string TableName);

        /// <summary>
        /// Value is marshaled as a VARIANT (UnmanagedType.Struct), so any boxed value can be
        /// passed. How it is matched against FieldName is decided by the component.
        /// </summary>
        [DispId(801)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        public virtual extern object FindEntity(
            [In, MarshalAs(UnmanagedType.BStr)] string TableName,
            [In, MarshalAs(UnmanagedType.BStr)] string FieldName,
            [In, MarshalAs(UnmanagedType.Struct)] object Value);

        /// <summary>
        /// Context is also sent as a VARIANT, while Script is a plain BSTR.
        /// </summary>
        [DispId(36)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public virtual extern valbeRenCustomRecord CreateCustomRecord(
            [In, MarshalAs(UnmanagedType.BStr)] string Script,
            [In, MarshalAs(UnmanagedType.Struct)] object Context);

        /// <summary>
        /// BeginTrans, CommitTrans and RollBackTrans differ only in DispId (4129 to 4131). All
        /// three take the same optional Database argument and return nothing.
        /// </summary>
        [DispId(4129)]
        public virtual extern void BeginTrans(
            [In, Optional, MarshalAs(UnmanagedType.BStr)] string Database);

        [DispId(4130)]
        public virtual extern void CommitTrans(
            [In, Optional, MarshalAs(UnmanagedType.BStr)] string Database);

        [DispId(4131)]
        public virtual extern void RollBackTrans(
            [In, Optional, MarshalAs(UnmanagedType.BStr)] string Database);

        [DispId(62)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string GetPage(
            [In, Optional, MarshalAs(UnmanagedType.BStr)] string GroupName);

        /// <summary>
        /// Returns nothing, so the content string is handed to the component with no reply.
        /// </summary>
        [DispId(72)]
        public virtual extern void AddContent(
            [In, MarshalAs(UnmanagedType.BStr)] string Content);

        /// <summary>
        /// Returns a plain int, and all six string arguments are marked optional.
        /// </summary>
        [DispId(73)]
        public virtual extern int GetNextId(
            [In, Optional, MarshalAs(UnmanagedType.BStr)] string ATableName,
            [In, Optional, MarshalAs(UnmanagedType.BStr)] string ADriver,
            [In, Optional, MarshalAs(UnmanagedType.BStr)] string AServer,
            [In, Optional, MarshalAs(UnmanagedType.BStr)] string ADatabaseName,
            [In, Optional, MarshalAs(UnmanagedType.BStr)] string ALogin,
            [In, Optional, MarshalAs(UnmanagedType.BStr)] string APassword);

        [DispId(27)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string GetViewHTML(
            [In, MarshalAs(UnmanagedType.BStr)] string ObjectName);

        /// <summary>
        /// NoToHistory is the only non-string optional parameter here. Like other bool parameters
        /// in COM interop, it is marshaled by default as a VARIANT_BOOL.
        /// </summary>
        [DispId(24)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string Init(
            [In, MarshalAs(UnmanagedType.BStr)] string QueryString,
            [In, MarshalAs(UnmanagedType.BStr)] string ContentString,
            [In, Optional, MarshalAs(UnmanagedType.BStr)] string HTTPS,
            [In, Optional, MarshalAs(UnmanagedType.BStr)] string HostName,
            [In, Optional] bool NoToHistory,
            [In, Optional, MarshalAs(UnmanagedType.BStr)] string UserAgent,
            [In, Optional, MarshalAs(UnmanagedType.BStr)] string Accept);

        [DispId(25)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string GetTabs(
            [In, Optional, MarshalAs(UnmanagedType.BStr)] string GroupName);

        /// <summary>
        /// CreateQuery, QueryFirst, QueryNext, QueryEof and QueryField share only the name strings
        /// passed to them. Any cursor stepped through by these calls is held by the component, not
        /// by this class.
        /// </summary>
        [DispId(26)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string CreateQuery(
            [In, MarshalAs(UnmanagedType.BStr)] string QueryName,
            [In, MarshalAs(UnmanagedType.BStr)] string SelectString,
            [Optional, MarshalAs(UnmanagedType.BStr)] string DatabaseName);

        /// <summary>
        /// UnmanagedType.Error marks the int return as an HRESULT-style error code in the type
        /// library, so callers get a status value to test rather than data.
        /// </summary>
        [DispId(28)]
        [return: MarshalAs(UnmanagedType.Error)]
        public virtual extern int QueryNext(
            [In, MarshalAs(UnmanagedType.BStr)] string QueryName);

        /// <summary>
        /// The bool result is marshaled by default as a VARIANT_BOOL.
        /// </summary>
        [DispId(6)]
        public virtual extern bool QueryEof(
            [In, MarshalAs(UnmanagedType.BStr)] string QueryName);

        [DispId(7)]
        [return: MarshalAs(UnmanagedType.Error)]
        public virtual extern int QueryFirst(
            [In, MarshalAs(UnmanagedType.BStr)] string QueryString);

        /// <summary>
        /// Reports through the same error-code return as QueryNext and QueryFirst.
        /// </summary>
        [DispId(8)]
        [return: MarshalAs(UnmanagedType.Error)]
        public virtual extern int ExecSql(
            [In, MarshalAs(UnmanagedType.BStr)] string SQL,
            [Optional, MarshalAs(UnmanagedType.BStr)] string Database);

        [DispId(9)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string QueryField(
            [In, MarshalAs(UnmanagedType.BStr)] string QueryName,
            [In, MarshalAs(UnmanagedType.BStr)] string FieldName);

        [DispId(10)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string GetViewHTMLFromQuery(
            [In, MarshalAs(UnmanagedType.BStr)] string ObjectName,
            [In, MarshalAs(UnmanagedType.BStr)] string QueryName);

        /// <summary>
        /// QueryName may be omitted, while Context and FieldName are required.
        /// </summary>
        [DispId(11)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string GetContextInfo(
            [In, MarshalAs(UnmanagedType.BStr)] string Context,
            [In, MarshalAs(UnmanagedType.BStr)] string FieldName,
            [Optional, MarshalAs(UnmanagedType.BStr)] string QueryName);

        [DispId(13)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string Url(
            [In, MarshalAs(UnmanagedType.BStr)] string Action);

        /// <summary>
        /// Takes three required strings followed by three optional ones, and all six are strings.
        /// Swapping Caption, ImageName and Url positionally still compiles, so their order must be
        /// checked by the caller.
        /// </summary>
        [DispId(14)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string Button(
            [In, MarshalAs(UnmanagedType.BStr)] string Caption,
            [In, MarshalAs(UnmanagedType.BStr)] string ImageName,
            [In, MarshalAs(UnmanagedType.BStr)] string Url,
            [In, Optional, MarshalAs(UnmanagedType.BStr)] string PermissionsEntity,
            [In, Optional, MarshalAs(UnmanagedType.BStr)] string PermissionsType,
            [In, Optional, MarshalAs(UnmanagedType.BStr)] string Target);

        [DispId(15)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string GetEditHTML(
            [In, MarshalAs(UnmanagedType.BStr)] string ObjectName,
            [Optional, MarshalAs(UnmanagedType.BStr)] string BeenThere);

        [DispId(16)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string GetEditHTMLFromQuery(
            [In, MarshalAs(UnmanagedType.BStr)] string ObjectName,
            [In, MarshalAs(UnmanagedType.BStr)] string QueryName,
            [In, Optional, MarshalAs(UnmanagedType.BStr)] string BeenThere);

        [DispId(12)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string BoxCaption(
            [In, MarshalAs(UnmanagedType.BStr)] string Code);

        [DispId(17)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string StartTable(
            [Optional, MarshalAs(UnmanagedType.BStr)] string Extra);

        /// <summary>
        /// Takes no arguments and returns a BSTR, like StartTable.
        /// </summary>
        [DispId(18)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string EndTable();

        [DispId(19)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string BuildColumns(
            [In, MarshalAs(UnmanagedType.BStr)] string ObjectName);

        [DispId(20)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string BuildValues(
            [In, MarshalAs(UnmanagedType.BStr)] string ObjectName);

        [DispId(21)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string BuildFieldValueSet(
            [In, MarshalAs(UnmanagedType.BStr)] string ObjectName);

        /// <summary>
        /// Takes eight required strings followed by nine optional ones. Because all seventeen are
        /// strings, two swapped positional arguments compile silently, so named arguments are the
        /// safer way to call it.
        /// </summary>
        [DispId(23)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string MailMerge(
            [In, MarshalAs(UnmanagedType.BStr)] string Database,
            [In, MarshalAs(UnmanagedType.BStr)] string SQL,
            [In, MarshalAs(UnmanagedType.BStr)] string Action,
            [In, MarshalAs(UnmanagedType.BStr)] string Use,
            [In, MarshalAs(UnmanagedType.BStr)] string Save,
            [In, MarshalAs(UnmanagedType.BStr)] string DocLibPath,
            [In, MarshalAs(UnmanagedType.BStr)] string Print,
            [In, MarshalAs(UnmanagedType.BStr)] string TemplatePath,
            [In, Optional, MarshalAs(UnmanagedType.BStr)] string NamedTemplate,
            [In, Optional, MarshalAs(UnmanagedType.BStr)] string NextURL,
            [In, Optional, MarshalAs(UnmanagedType.BStr)] string FailURL,
            [In, Optional, MarshalAs(UnmanagedType.BStr)] string NotSavedURL,
            [In, Optional, MarshalAs(UnmanagedType.BStr)] string EmailSubject,
            [In, Optional, MarshalAs(UnmanagedType.BStr)] string SaveTemplateTitle,
            [In, Optional, MarshalAs(UnmanagedType.BStr)] string SaveDocName,
            [In, Optional, MarshalAs(UnmanagedType.BStr)] string SaveDocDir,
            [In, Optional, MarshalAs(UnmanagedType.BStr)] string TemplateName);

        /// <summary>
        /// Sends the ID and password as BSTRs and returns the component's reply as a string.
        /// </summary>
        [DispId(29)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string Logon(
            [In, MarshalAs(UnmanagedType.BStr)] string LogonID,
            [In, MarshalAs(UnmanagedType.BStr)] string Password);

        [DispId(56)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string CheckFormat(
            [In, MarshalAs(UnmanagedType.BStr)] string InValue);

        // Properties

        [DispId(37)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string get_UserOption(
            [In, MarshalAs(UnmanagedType.BStr)] string OptionName);

        /// <summary>
        /// Shares DispId 37 with get_UserOption. In IDispatch, a property's getter and setter use
        /// one id and differ only by invoke kind, so this pair must keep matching ids.
        /// </summary>
        [DispId(37)]
        public virtual extern void set_UserOption(
            [In, MarshalAs(UnmanagedType.BStr)] string OptionName,
            [In, MarshalAs(UnmanagedType.BStr)] string Value);

        /// <summary>
        /// Unlike in Init, all four request strings here are required. The result is typed as the
        /// valbeRenReportBlock interface.
        /// </summary>
        [DispId(34)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public virtual extern valbeRenReportBlock OpenReports(
            [In, MarshalAs(UnmanagedType.BStr)] string QueryString,
            [In, MarshalAs(UnmanagedType.BStr)] string ContentString,
            [In, MarshalAs(UnmanagedType.BStr)] string UserAgent,
            [In, MarshalAs(UnmanagedType.BStr)] string Accept);

        [DispId(33)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string GetCustomEntityTopFrame(
            [In, MarshalAs(UnmanagedType.BStr)] string EntityName);

        /// <summary>
        /// EntityId is the only optional int parameter in the class, while EntityName is required.
        /// </summary>
        [DispId(38)]
        public virtual extern void SetContext(
            [In, MarshalAs(UnmanagedType.BStr)] string EntityName,
            [In, Optional] int EntityId);

        /// <summary>
        /// AValue goes as a double and both currency codes go as ints. The converted amount comes
        /// back as a string, not a number.
        /// </summary>
        [DispId(35)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string ConvertValue(
            [In] double AValue,
            [In] int AFromCurr,
            [In] int AToCurr);

        /// <summary>
        /// Takes and returns nothing, so any outcome shows only through the component's side
        /// effects or a COM error.
        /// </summary>
        [DispId(40)]
        public virtual extern void RunEscalationService();

        /// <summary>
        /// Returns an int whose meaning is set by the component.
        /// </summary>
        [DispId(42)]
        public virtual extern int CreateSearchIndex();

        /// <summary>
        /// ShouldWait is a required bool, marshaled by default as a VARIANT_BOOL.
        /// </summary>
        [DispId(301)]
        public virtual extern void LaunchCRMIntegration(
            [In] bool ShouldWait);
    }
}
