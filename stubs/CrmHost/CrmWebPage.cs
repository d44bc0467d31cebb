// Stand-in for the CRM's web page object and what it hands out (ICrmWebObject, ICrmDispatch,
// ICrmKeys, ICrmUserSession): one request's query and posted fields in, the page's HTML out.
// Members that no page of the suite calls throw NotSupportedException.
using System;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.Linq;
using System.Text;
using System.Web;
using FensaTec.Wrapper;

namespace CrmHost
{
    public class CrmWebPage : MarshalByRefObject, ICrmWebObject
    {
        readonly NameValueCollection query, form;
        readonly StringBuilder tabs = new StringBuilder(), errors = new StringBuilder(), content = new StringBuilder(),
            buttons = new StringBuilder(), filter = new StringBuilder();
        bool beenThere;

        public CrmServer Server { get; }
        public CrmMetadata Metadata { get; }
        public Dictionary<string, string> Overrides { get; } = new Dictionary<string, string>();
        public Dictionary<int, int> KeyValues { get; } = new Dictionary<int, int>();

        /// <summary>A request for a plugin page: the query string (with the dll and function) and the posted form.</summary>
        public CrmWebPage(CrmServer server, string dll, string function, string queryString, string formData)
        {
            Server = server;
            query = HttpUtility.ParseQueryString("dotnetdll=" + dll + "&dotnetfunc=" + function + (string.IsNullOrEmpty(queryString) ? "" : "&" + queryString));
            form = HttpUtility.ParseQueryString(formData ?? "");
            Metadata = new CrmMetadata(this);
            foreach (string name in query.AllKeys.Where(k => k != null && k.StartsWith("Key")))
                if (int.TryParse(name.Substring(3), out int index) && int.TryParse(query[name], out int value))
                    KeyValues[index] = value;
        }

        public static NotSupportedException Unsupported() => new NotSupportedException("Not part of the CRM host stand-in");

        public string QueryField(string name) => query[name];
        public string ContentField(string name) => form[name];
        public string ErrorsHtml => errors.ToString();

        /// <summary>The page as the CRM would send it: tabs, errors, filter box, content and buttons.</summary>
        public string Html() =>
            "<html><head><title>CRM</title><link rel=stylesheet href=\"/crm/Themes/crm.css\"></head><body>\n"
            + "<div class=TABS>" + tabs + "</div>\n" + (errors.Length > 0 ? "<div class=ErrorContent>" + errors + "</div>\n" : "")
            + "<table width=100%><tr>" + (filter.Length > 0 ? "<td valign=top class=FILTER>" + filter + "</td>" : "")
            + "<td valign=top>" + content + "</td><td valign=top class=BUTTONS>" + buttons + "</td></tr></table>\n</body></html>";

        string KeysQuery() => string.Concat(KeyValues.OrderBy(k => k.Key).Select(k => "&Key" + k.Key + "=" + k.Value));

        public string Url(string AAction) => AAction.Contains(".asp")
            ? "/crm/CustomPages/" + AAction + (AAction.Contains("?") ? "&" : "?") + "SID=1" + KeysQuery()
            : "/crm/eware.dll/Do?SID=1&Act=" + AAction + KeysQuery();

        public string UrlSetKeys(string AAction, int AJumpKey, int AJumpKeyValue) => AJumpKey == 0
            ? Url(AAction)
            : Url(AAction).Split('&')[0] + "&Act=" + AAction + "&Key0=" + AJumpKey + "&Key" + AJumpKey + "=" + AJumpKeyValue;

        public void AddContent(string AValue) => content.Append(AValue);
        public void AddError(string AValue) => errors.Append(AValue).Append("<br>");
        public void AddFilterButton(string AContent) => filter.Append(AContent);
        public void AddUrlButton(string ACaption, string AImage, string AUrl) =>
            buttons.Append("<a class=ButtonItem href=\"" + HttpUtility.HtmlAttributeEncode(AUrl) + "\"><img src=\"/crm/img/Buttons/" + AImage + "\">" + HttpUtility.HtmlEncode(ACaption) + "</a><br>");
        public void AddSubmitButton(string ACaption, string AImage, string ASubmit) =>
            AddUrlButton(ACaption, AImage, (ASubmit.StartsWith("javascript:") ? "" : "javascript:") + ASubmit + "document.EntryForm.submit();");
        public string GetHelpButton(string aHelpFile, bool aUseCaption, bool aSmallButton) =>
            "<a class=ButtonItem href=\"/crm/help/" + aHelpFile + "\"><img src=\"/crm/img/Buttons/help.gif\">" + (aUseCaption ? "Help" : "") + "</a>";
        public void AddHelpButton(string aHelpFile, bool aUseCaption, bool aSmallButton) => buttons.Append(GetHelpButton(aHelpFile, aUseCaption, aSmallButton)).Append("<br>");
        public void AddTabHead(string aCaption) => tabs.Append("<span class=TABON>" + HttpUtility.HtmlEncode(aCaption) + "</span>");
        public string GetTabs(string AGroupName) { AddTabHead(AGroupName == "" ? "Home" : AGroupName); return tabs.ToString(); }

        public bool BeenThere() => beenThere || form.Count > 0;
        public void SetBeenThere(bool AValue) => beenThere = AValue;
        public string Content(string AFieldName) => form[AFieldName] ?? query[AFieldName];
        public void OverrideValue(string Name, string Value) => Overrides[Name] = Value;

        public IeWareEntity CreateEntity(string TableName) => new CrmRecord(Server, TableName);
        public IeWareRecord CreateRecord(string TableName, string MachineName) => new CrmRecord(Server, TableName);
        public IeWareRecord FindRecord(string TableName, string QueryString) => new CrmRecord(Server, TableName, QueryString);
        public IeWareQuery GetQuery() => new CrmQuery(Server);
        public ICrmDispatch GetDispatch() => new CrmDispatch(this);
        public ICrmKeys GetKeys() => new CrmKeys(this);
        public ICrmMetadata GetMetadata() => Metadata;
        public ICrmUserSession GetUserSession() => Server.Session;
        public bool LogMessage(string AFileName, string AMessage, int ALevel) { Server.Log.AppendLine(AFileName + " " + ALevel + ": " + AMessage); return true; }

        public string hForm(int AAction, int AMode) => "<form name=EntryForm method=post action=\"/crm/eware.dll/Do?" + HttpUtility.HtmlAttributeEncode(query.ToString()) + "\">";
        public string hInputHidden(string AFieldName, string AValue) => "<input type=hidden id=\"" + AFieldName + "\" name=\"" + AFieldName + "\" value=\"" + HttpUtility.HtmlAttributeEncode(AValue) + "\">";
        public string hBoxContent(string AContent, int AColSpan, string AClass, bool ADrawBottomBorder, bool ADrawTopBorder, string AId) =>
            "<tr><td colspan=" + AColSpan + " class=" + AClass + ">" + AContent + "</td></tr>";
        public string hBoxTitle(string ATitle, string AUrl, bool AWideCaption, string AId, string AToRight) =>
            "<tr><td class=PANEREPEAT>" + (string.IsNullOrEmpty(AUrl) ? HttpUtility.HtmlEncode(ATitle) : "<a href=\"" + AUrl + "\">" + HttpUtility.HtmlEncode(ATitle) + "</a>") + AToRight + "</td></tr>";
        public string jsReady(string AInput) => AInput.Replace("\\", "\\\\").Replace("'", "\\'");

        public void AddButtonContent(string AContent) => throw Unsupported();
        public void AddHeaderContent(string AContent) => throw Unsupported();
        public void AddHeadScript(string AScript) => throw Unsupported();
        public void AddToHeader(string AContent) => throw Unsupported();
        public void AddInfo(string AValue) => throw Unsupported();
        public void AddTopContent(string ATop) => throw Unsupported();
        public void AddWorkflowButtons(string AEntityName) => throw Unsupported();
        public void SaveWorkflowNewScreenNet(string AEntityName) => throw Unsupported();
        public void DontAddToHistory() => throw Unsupported();
        public string GetWorkflowNewScreenNet(string AEntityName) => throw Unsupported();
        public string GetWorkflowEditScreenNet(string AEntityName, IeWareRecord ARecord) => throw Unsupported();
        public bool ValidateWorkflowNewScreenNet() => throw Unsupported();
        public IeWareRecord FindCurrentRecord(string TableName) => throw Unsupported();
        public IeWareEntity FindEntity(string TableName, string FieldName, object Value) => throw Unsupported();
        public IeWareBlock GetBlock(string BlockName) => throw Unsupported();
        public string GetContextInfo(string Context, string FieldName, string QueryName) => throw Unsupported();
        public string GetCustomEntityTopFrame(string EntityName) => throw Unsupported();
        public string GetEditHtml(string ABoxName, string ASQl) => throw Unsupported();
        public int GetNextId(string ATableName, string ADriver, string AServer, string ADatabaseName, string AUserName, string APassword) => throw Unsupported();
        public string hBlankRow() => throw Unsupported();
        public string hDiv(string AId, string AClass, string AContent, string AExtraContent) => throw Unsupported();
        public string hDoubleBoxContent(string AContent1, string AContent2, bool AFillGap, bool AUseHeaderStyle, bool ADrawBottomBorder, string AClass1, string AClass2, bool ASimpleTableOnly) => throw Unsupported();
        public string hDoubleBoxTitle(string ACaption1, string AUrl1, string ACaption2, string AUrl2) => throw Unsupported();
        public string hEndTable() => throw Unsupported();
        public string hFilledRow(bool AShowSideBorderLines) => throw Unsupported();
        public string hInputCheckBox(string AName, bool AChecked, string AOnClick, string AValue, bool ADisabled, string AContent, string AAltValue) => throw Unsupported();
        public string hInputMultiText(string AName, string AValue, int ASize, int ARows, string AOnChange) => throw Unsupported();
        public string hInputPassword(string AName, string AValue, int AMaxLength, int ASize) => throw Unsupported();
        public string hInputRadioButton(string AName, string AValue, bool AChecked, string AAction, bool ADisabled, string AExtra) => throw Unsupported();
        public string hInputText(string AName, string AValue, int AMaxLength, int ASize, string AOnClick, string AOnChange, bool AReadOnly, string AExtraContent) => throw Unsupported();
        public string hSpan(string AId, string AContent, string AExtraContent) => throw Unsupported();
        public string hStartTable() => throw Unsupported();
        public string hTable(string AContent, string AClass) => throw Unsupported();
        public string hTd(string AContent, string AClass, string AExtraContent) => throw Unsupported();
        public string hTr(string AContent, string AClass) => throw Unsupported();
        public string MailMerge(string Database, string SQL, string Action, string Use, string Save, string DocLibPath, string Print, string TemplatePath, string NamedTemplate, string NextUrl, string FailUrl, string NotSavedUrl, string EmailSubject, string SaveTemplateTitle, string SaveDocName, string SaveDocDir, string TemplateName) => throw Unsupported();
        public void RefreshMetadata(string AFamily) => throw Unsupported();
        public bool SaveChanges(string ABoxName, string AEntityName, string ASQl) => throw Unsupported();
        public void SetContext(string EntityName, int EntityId) => throw Unsupported();
        public string UrlFromKeys(ICrmKeys AKeys) => throw Unsupported();
        public ICrmSavedSearch getSavedSearch(ICrmGrid AGrid) => throw Unsupported();
        public string AfterHeadBeforeBody { get => throw Unsupported(); set => throw Unsupported(); }
        public string CoachingCaption { get => throw Unsupported(); set => throw Unsupported(); }
        public string OnLoad { get => throw Unsupported(); set => throw Unsupported(); }
        public string OnUnLoad { get => throw Unsupported(); set => throw Unsupported(); }
    }

    public class CrmDispatch : MarshalByRefObject, ICrmDispatch
    {
        readonly CrmWebPage page;
        public CrmDispatch(CrmWebPage page) { this.page = page; }

        // The CRM names the tab group in T=; an entity's own tabs belong to the group of its table.
        public string TabGroupName => page.QueryField("T")
            ?? (page.KeyValues.TryGetValue(0, out int key) ? page.Metadata.GetTableInfoFromKey(key)?.Caption : null);
        public string ContentField(string AFieldName) => page.ContentField(AFieldName);
        public string QueryField(string AFieldName) => page.QueryField(AFieldName);
        public string EitherField(string AFieldName) => page.ContentField(AFieldName) ?? page.QueryField(AFieldName);
        public void StartTransaction() => page.Server.StartTransaction();
        public void Commit() => page.Server.Commit();
        public void Rollback() => page.Server.Rollback();
        // The stand-in serves one user, so a record lock is always granted.
        public string GetLock(string ATableName, int ARecordId) => "";
        public void FreeLocks() { }
        public string Database => throw CrmWebPage.Unsupported();
        public string Host => throw CrmWebPage.Unsupported();
        public string InstallName => throw CrmWebPage.Unsupported();
        public string GetCookie(string AFieldName) => throw CrmWebPage.Unsupported();
        public string GetVersionInfo() => throw CrmWebPage.Unsupported();
        public void Redirect(string AUrl) => throw CrmWebPage.Unsupported();
        public string ServerVariable(string VariableName) => throw CrmWebPage.Unsupported();
        public void SetCookie(string AFieldName, string AValue) => throw CrmWebPage.Unsupported();
    }

    /// <summary>The request's keys: Key0 names the dominant key, KeyN holds the id of table N.</summary>
    public class CrmKeys : MarshalByRefObject, ICrmKeys
    {
        readonly CrmWebPage page;
        public CrmKeys(CrmWebPage page) { this.page = page; }

        int Index(object key) => key is string table ? page.Metadata.GetTableInfo(table)?.key ?? -1 : Convert.ToInt32(key);
        public int Count => page.KeyValues.Count;
        public int GetKey(object KeyIndex) => page.KeyValues.TryGetValue(Index(KeyIndex), out int value) ? value : -1;
        public void SetKey(object KeyIndex, int KeyValue) => page.KeyValues[Index(KeyIndex)] = KeyValue;
    }

    /// <summary>The one signed-in user: an administrator with every right, and the session state.</summary>
    public class CrmUserSession : MarshalByRefObject, ICrmUserSession
    {
        readonly Dictionary<string, object> state = new Dictionary<string, object>();

        public int UserId => 1;
        public string Logon => "admin";
        public string UserName => "Administrator";
        public string Language => "US";
        public string VirtualImgPath => "/crm/img/";
        public bool HasRights(int PermissionType, string TableName) => true;
        public bool IsInRange(int PermissionType, string TableName, int TerritoryId, int AssignedToUser, int TeamId, int CreatedByUser) => true;
        public bool IsAdmin() => true;
        public object get_StateObject(string key) => state.TryGetValue(key, out var value) ? value : null;
        public void set_StateObject(string key, object value) => state[key] = value;
        public int ChannelId => throw CrmWebPage.Unsupported();
        public string ChannelName => throw CrmWebPage.Unsupported();
        public string EmailAddress => throw CrmWebPage.Unsupported();
        public string PhoneNumber => throw CrmWebPage.Unsupported();
        public int Territory => throw CrmWebPage.Unsupported();
        public string get_Preference(string Name) => throw CrmWebPage.Unsupported();
        public void set_Preference(string Name, string Value) => throw CrmWebPage.Unsupported();
        public bool HasInfoAdminRight(string AdminRight) => throw CrmWebPage.Unsupported();
        public bool IsInfoAdmin() => throw CrmWebPage.Unsupported();
        public int GetTeamCount() => throw CrmWebPage.Unsupported();
        public string GetTeam(int index) => throw CrmWebPage.Unsupported();
    }
}
