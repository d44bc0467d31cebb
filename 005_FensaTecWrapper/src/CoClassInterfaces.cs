// The coclass interfaces of the CRM server's type library, in the form tlbimp gives them: each
// carries the GUID of its default interface and names the class that "new" creates. The four
// interfaces at the end are only return types and have no members here.
using System.Runtime.InteropServices;

namespace FensaTec.Wrapper
{
    [ComImport, Guid("77EB6C89-BD2A-4347-A902-C2D153B9B5A2"), CoClass(typeof(ActiveFormXClass))]
    public interface ActiveFormX : IActiveFormX { }

    [ComImport, Guid("57C19E20-2143-47C4-AB08-22022338D736"), CoClass(typeof(CrmFileBlockClass))]
    public interface CrmFileBlock : ICRMFileBlock { }

    [ComImport, Guid("3AE723BB-45EA-11D5-A987-005004A81B13"), CoClass(typeof(valbeRenBaseClass))]
    public interface valbeRenBase : IeWareBase { }

    [ComImport, Guid("C6D16ED7-0619-11D4-B22A-0050DA36164A"), CoClass(typeof(valbeRenBlockContainerClass))]
    public interface valbeRenBlockContainer : IeWareBlockContainer { }

    [ComImport, Guid("5388D1F9-D007-4B78-B1B9-174666AD50E1"), CoClass(typeof(valbeRenCalendarBlockClass))]
    public interface valbeRenCalendarBlock : IeWareCalendarBlock { }

    [ComImport, Guid("5BF5ACC5-0498-11D4-91A8-005004A840A5"), CoClass(typeof(valbeRenChartGraphicBlockClass))]
    public interface valbeRenChartGraphicBlock : IeWareChartGraphicBlock { }

    [ComImport, Guid("809F43F1-0ACE-11D4-8177-005004F658FC"), CoClass(typeof(valbeRenContentBlockClass))]
    public interface valbeRenContentBlock : IeWareContentBlock { }

    [ComImport, Guid("2326BC8D-743E-46B7-B283-C744A50CA1C0"), CoClass(typeof(valbeRenEntityClass))]
    public interface valbeRenEntity : IeWareEntity { }

    [ComImport, Guid("B4AA701F-DBB5-48B5-967B-5E064FD1D7B7"), CoClass(typeof(valbeRenEntityCollectionClass))]
    public interface valbeRenEntityCollection : IeWareEntityCollection { }

    [ComImport, Guid("E57E69E0-37A7-11D4-B269-0050DA36164A"), CoClass(typeof(valbeRenEntryBlockClass))]
    public interface valbeRenEntryBlock : IeWareEntryBlock { }

    [ComImport, Guid("83D1B765-9B4D-427F-A5CA-01A246FC61AA"), CoClass(typeof(valbeRenEntryGroupBlockClass))]
    public interface valbeRenEntryGroupBlock : IeWareEntryGroupBlock { }

    [ComImport, Guid("8177CD39-FFDD-11D3-8168-005004F658FC"), CoClass(typeof(valbeRenFileBlockClass))]
    public interface valbeRenFileBlock : IeWareFileBlock { }

    [ComImport, Guid("024395C0-275B-11D5-A96A-005004A81B13"), CoClass(typeof(valbeRenGraphic3dBlockClass))]
    public interface valbeRenGraphic3dBlock : IeWareGraphic3dBlock { }

    [ComImport, Guid("4403EFE1-0195-11D4-91A4-005004A840A5"), CoClass(typeof(valbeRenGraphicBlockClass))]
    public interface valbeRenGraphicBlock : IeWareGraphicBlock { }

    [ComImport, Guid("E57E69E5-37A7-11D4-B269-0050DA36164A"), CoClass(typeof(valbeRenGridColBlockClass))]
    public interface valbeRenGridColBlock : IeWareGridColBlock { }

    [ComImport, Guid("65FC2C60-CED2-4CA2-9FC6-8F54F4176FCE"), CoClass(typeof(valbeRenInsertRecordClass))]
    public interface valbeRenInsertRecord : IeWareInsertRecord { }

    [ComImport, Guid("E1998B51-072F-406E-B401-16E2CB392C5F"), CoClass(typeof(valbeRenInternalScriptClass))]
    public interface valbeRenInternalScript : IeWareInternalScript { }

    [ComImport, Guid("FB0DCCE1-0F83-11D4-817E-005004F658FC"), CoClass(typeof(valbeRenKBBlockClass))]
    public interface valbeRenKBBlock : IeWareKBBlock { }

    [ComImport, Guid("9DAE26E5-0229-4C41-B71F-911C717B6485"), CoClass(typeof(valbeRenListBlockClass))]
    public interface valbeRenListBlock : IeWareListBlock { }

    [ComImport, Guid("3BE1A421-FE45-11D3-8161-005004F658FC"), CoClass(typeof(valbeRenMarqueeBlockClass))]
    public interface valbeRenMarqueeBlock : IeWareMarqueeBlock { }

    [ComImport, Guid("6FAF79F5-FF13-11D3-9F19-0050DA635A8B"), CoClass(typeof(valbeRenMessageBlockClass))]
    public interface valbeRenMessageBlock : IeWareMessageBlock { }

    [ComImport, Guid("024395C8-275B-11D5-A96A-005004A81B13"), CoClass(typeof(valbeRenNMChatBlockClass))]
    public interface valbeRenNMChatBlock : IeWareNMChatBlock { }

    [ComImport, Guid("AA011781-F7E1-4BEB-B3FF-6CC2DB8D7311"), CoClass(typeof(valbeRenOrgGraphicBlockClass))]
    public interface valbeRenOrgGraphicBlock : IeWareOrgGraphicBlock { }

    [ComImport, Guid("024395C4-275B-11D5-A96A-005004A81B13"), CoClass(typeof(valbeRenPipelineGraphicClass))]
    public interface valbeRenPipelineGraphic : IeWarePipelineGraphic { }

    [ComImport, Guid("EBC5D3C0-E3C8-401C-9D6D-90B8557F23CA"), CoClass(typeof(valbeRenQueryClass))]
    public interface valbeRenQuery : IeWareQuery { }

    [ComImport, Guid("B55EDAB3-68F8-44BB-8961-D6F8E9EDD4DC"), CoClass(typeof(valbeRenRecordClass))]
    public interface valbeRenRecord : IeWareRecord { }

    [ComImport, Guid("B8446E29-2CB8-11D5-A96E-005004A81B13"), CoClass(typeof(valbeRenReportBlockClass))]
    public interface valbeRenReportBlock : IeWareReportBlock { }

    [ComImport, Guid("F9D6FF21-4F58-11D5-A992-005004A81B13"), CoClass(typeof(valbeRenReportChartClass))]
    public interface valbeRenReportChart : IeWareReportChart { }

    [ComImport, Guid("A2F88A91-0C6C-436B-9C2B-FD46809EC544"), CoClass(typeof(valbeRenReportExecuteClass))]
    public interface valbeRenReportExecute : IeWareReportExecute { }

    [ComImport, Guid("34A91830-2CF0-11D5-A96E-005004A81B13"), CoClass(typeof(valbeRenReportFieldsClass))]
    public interface valbeRenReportFields : IeWareReportFields { }

    [ComImport, Guid("34A91838-2CF0-11D5-A96E-005004A81B13"), CoClass(typeof(valbeRenReportGroupsClass))]
    public interface valbeRenReportGroups : IeWareReportGroups { }

    [ComImport, Guid("3AE723B1-45EA-11D5-A987-005004A81B13"), CoClass(typeof(valbeRenReportListClass))]
    public interface valbeRenReportList : IeWareReportList { }

    [ComImport, Guid("9E14267A-CA5E-4517-B94B-86FD2D126D9C"), CoClass(typeof(valbeRenSelfServiceClass))]
    public interface valbeRenSelfService : IeWareSelfService { }

    [ComImport, Guid("00539330-F4DF-11D3-B213-0050DA36164A"), CoClass(typeof(valbeRenSelfServiceProfileUpdateClass))]
    public interface valbeRenSelfServiceProfileUpdate : IeWareSelfServiceProfileUpdate { }

    [ComImport, Guid("302BB060-92C3-4C0A-9AE3-D47E60B225E7"), CoClass(typeof(valbeRenStringListClass))]
    public interface valbeRenStringList : IeWareStringList { }

    [ComImport, Guid("03E826FC-6D12-428E-B074-294346D00565"), CoClass(typeof(valbeRenTargetListBlockClass))]
    public interface valbeRenTargetListBlock : IeWareTargetListBlock { }

    [ComImport, Guid("306B1879-6FCC-49EB-A67A-9641913758B4"), CoClass(typeof(valbeRenTargetListFieldsClass))]
    public interface valbeRenTargetListFields : IeWareTargetListFields { }

    [ComImport, Guid("C381B436-C311-4A5E-81F6-46B6F37E60A9"), CoClass(typeof(valbeRenWebServiceClass))]
    public interface valbeRenWebService : IeWareWebService { }

    public interface valbeRenCustomRecord { }

    public interface valbeRenReportField { }

    public interface valbeRenReportBand { }

    public interface valbeRenTargetListField { }

    /// <summary>
    /// The query's named indexed property FieldValue, which C# source cannot declare: the
    /// property hands this object out and it is indexed by field name.
    /// </summary>
    public interface IeWareFieldValues
    {
        object this[[In, MarshalAs(UnmanagedType.BStr)] string FieldName] { get; }
    }

    /// <summary>The events of ActiveFormX as the class lists them; it declares none.</summary>
    [ComVisible(false)]
    public interface IActiveFormXEvents_Event { }
}
