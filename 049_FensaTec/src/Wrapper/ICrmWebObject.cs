/*
 * Declares the COM contract for a CRM web page object and holds no code of its own. Its members
 * fall into groups: void Add* calls that take page content, buttons and scripts; h* and jsReady
 * calls that return HTML or script strings; workflow screen calls; and accessors that return
 * entities, records, blocks, queries, keys, metadata, dispatch and user session objects.
 * IFensaTecBase.ExecWebPage takes an implementation of this interface as its first argument.
 */
using System;
using System.Runtime.InteropServices;
using System.Runtime.Versioning;

namespace FensaTec.Wrapper
{
    /// <summary>
    /// ComVisible exposes the interface to COM. InterfaceIsIUnknown makes it an early-bound vtable
    /// interface with no IDispatch, so late-bound script callers cannot reach it. Vtable slots
    /// follow declaration order, so inserting, removing or reordering members breaks COM clients
    /// that are already compiled; add new members only at the end.
    /// </summary>
    [ComVisible(true)]
    [System.Runtime.InteropServices.InterfaceTypeAttribute(System.Runtime.InteropServices.ComInterfaceType.InterfaceIsIUnknown)]

    public interface ICrmWebObject
    {	

        #region PUBLIC FUNCTIONS

        //HTML-based functions
        void AddButtonContent(string AContent);
        void AddContent( string AValue );
        void AddError( string AValue);
        void AddFilterButton(string AContent);
        void AddHeaderContent(string AContent);
        void AddHeadScript(string AScript);
        void AddToHeader(string AContent);
        void AddInfo(string AValue);
        void AddSubmitButton(string ACaption, string AImage, string ASubmit);
        void AddTopContent(string ATop);
        void AddUrlButton(string ACaption, string AImage, string AUrl);
        void AddHelpButton(string aHelpFile, bool aUseCaption, bool aSmallButton);
        string GetHelpButton(string aHelpFile, bool aUseCaption, bool aSmallButton);

        //Function to add Workflow Buttons
        void AddWorkflowButtons(string AEntityName);
        void SaveWorkflowNewScreenNet(string AEntityName);
        void DontAddToHistory();
        string GetWorkflowNewScreenNet(string AEntityName);
        string GetWorkflowEditScreenNet(string AEntityName, IeWareRecord ARecord);

        //Workflow for .Net web pages
        bool ValidateWorkflowNewScreenNet();

        //SImple BeenThere Functionds - NEVER Use this, use sessions instead
        bool BeenThere();
        void SetBeenThere(bool AValue);

        //New CRM 4.0 from - Web objects to do most of the hard work
        string Content(string AFieldName);
        /// <summary>
        /// The Create* and Find* members take a table name and return IeWare objects. FindEntity
        /// takes its match value as object, which COM marshals as a VARIANT.
        /// </summary>
        IeWareEntity CreateEntity(string TableName);
        IeWareRecord CreateRecord(string TableName, string MachineName);
        IeWareRecord FindCurrentRecord(string TableName);
        IeWareEntity FindEntity(string TableName, string FieldName, object Value);
        IeWareRecord FindRecord(string TableName, string QueryString);
        IeWareBlock GetBlock(string BlockName);
        string GetContextInfo(string Context, string FieldName, string QueryName);
        string GetCustomEntityTopFrame (string EntityName);
        ICrmDispatch GetDispatch();
        string GetEditHtml(string ABoxName, string ASQl);
        ICrmKeys GetKeys();
        ICrmMetadata GetMetadata();
        int GetNextId(string ATableName, string ADriver, string AServer, string ADatabaseName, string AUserName, string APassword);
        IeWareQuery GetQuery();
        string GetTabs (string AGroupName);
        void AddTabHead(string aCaption);
        ICrmUserSession GetUserSession();
        string hBlankRow();
        /// <summary>
        /// The h* builders return strings rather than taking a page, so their output can be nested:
        /// hTd output can be the content of hTr, and hTr output can be the content of hTable.
        /// </summary>
        string hBoxContent(string AContent, int AColSpan, string AClass, bool ADrawBottomBorder, bool ADrawTopBorder, string AId);
        string hBoxTitle(string ATitle, string AUrl, bool AWideCaption, string AId, string AToRight);
        string hDiv(string AId, string AClass, string AContent, string AExtraContent);
        string hDoubleBoxContent(string AContent1, string AContent2, bool AFillGap, bool AUseHeaderStyle, bool ADrawBottomBorder, string AClass1, string AClass2, bool ASimpleTableOnly);
        string hDoubleBoxTitle(string ACaption1, string AUrl1, string ACaption2, string AUrl2);
        string hEndTable();
        string hFilledRow(bool AShowSideBorderLines);
        string hForm(int AAction, int AMode);
        string hInputCheckBox(string AName, bool AChecked, string AOnClick, string AValue, bool ADisabled, string AContent, string AAltValue);
        string hInputHidden(string AFieldName, string AValue);
        string hInputMultiText(string AName, string AValue, int ASize, int ARows, string AOnChange);
        string hInputPassword(string AName, string AValue, int AMaxLength, int ASize);
        string hInputRadioButton(string AName, string AValue, bool AChecked, string AAction, bool ADisabled, string AExtra);
        string hInputText(string AName, string AValue, int AMaxLength, int ASize, string AOnClick, string AOnChange, bool AReadOnly, string AExtraContent);
        string hSpan(string AId, string AContent, string AExtraContent);
        string hStartTable();
        string hTable(string AContent, string AClass);
        string hTd(string AContent, string AClass, string AExtraContent);
        string hTr(string AContent, string AClass);
        string jsReady(string AInput);
        bool LogMessage(string AFileName, string AMessage, int ALevel);
        /// <summary>
        /// All seventeen options are positional strings, including Save and Print, and no defaults
        /// are declared. Every caller must therefore pass each one, in exactly this order.
        /// </summary>
        string MailMerge(string Database, string SQL, string Action, string Use, string Save, string DocLibPath, string Print, string TemplatePath, string NamedTemplate, string NextUrl, string FailUrl, string NotSavedUrl, string EmailSubject, string SaveTemplateTitle, string SaveDocName, string SaveDocDir, string TemplateName);
        void RefreshMetadata(string AFamily);
        bool SaveChanges(string ABoxName, string AEntityName, string ASQl);
        void SetContext(string EntityName, int EntityId);
        string Url(string AAction);
        string UrlFromKeys(ICrmKeys AKeys);
        string UrlSetKeys(string AAction, int AJumpKey, int AJumpKeyValue);
        void OverrideValue (string Name, string Value);
        ICrmSavedSearch getSavedSearch(ICrmGrid AGrid);
        #endregion

        #region PROPERTIES
        /// <summary>
        /// COM exposes each property as a get method and a put method, placed after all the methods
        /// above and in this order. A method inserted anywhere before them shifts these slots too.
        /// </summary>
        string AfterHeadBeforeBody { get; set; }
        string CoachingCaption { get; set; }
        string OnLoad { get; set; }
        string OnUnLoad { get; set; }
        #endregion
    }
}
