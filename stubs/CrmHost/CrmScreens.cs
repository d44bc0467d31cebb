// Stand-in for the CRM's screen and list objects (ICrmEntryGroup, ICrmEntry and its kinds, ICrmGrid,
// ICrmGridCol): screens render their entries as plain HTML forms, lists run their SQL and render rows.
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Web;
using FensaTec.Wrapper;

namespace CrmHost
{
    public class CrmEntry : MarshalByRefObject, ICrmEntryAdvSearchSelect, ICrmEntryDotNet
    {
        readonly CrmWebPage page;
        readonly HashSet<string> removedLookups = new HashSet<string>();

        public CrmEntry(CrmWebPage page, string name, int type) { this.page = page; Name = name; EntryType = type; }

        public string Caption { get; set; }
        public string CaptionFamily { get; set; }
        public int CaptionPos { get; set; }
        public string CreateScript { get; set; }
        public int DefaultType { get; set; }
        public string DefaultValue { get; set; }
        public int EntryType { get; set; }
        public int Height { get; set; }
        public bool Hidden { get; set; }
        public int JumpAction { get; set; }
        public string JumpCustomPage { get; set; }
        public string JumpEntity { get; set; }
        public int JumpKey { get; set; }
        public int MaxLength { get; set; }
        public string Name { get; set; }
        public bool NewLine { get; set; }
        public string OnChangeScript { get; set; }
        public bool ReadOnly { get; set; }
        public bool Required { get; set; }
        public int Size { get; set; }
        public string ValidateScript { get; set; }
        public int Width { get; set; }
        public bool AllowBlank { get; set; } = true;
        public bool AllowUnassigned { get; set; }
        public string LookupFamily { get; set; }
        public bool MultipleSelect { get; set; }
        public string SearchSQL { get; set; }
        public void RemoveLookUp(string Item) => removedLookups.Add(Item);
        public string SearchEntity { get; set; }
        public string TiedFields { get; set; }
        public string SearchTable { get; set; }
        public string ViewField { get; set; }
        public string ssViewFields { get; set; }
        public string IdField { get; set; }
        public bool SearchMultiple { get; set; }
        public string Restrictor { get; set; }
        public bool DisableValueHyperlinking { get; set; }
        public string HtmlBody { get; set; }

        string Shown(string value) => LookupFamily != null && !string.IsNullOrEmpty(value) ? page.Server.Translate(LookupFamily, value) : value;
        static string Encode(string text) => HttpUtility.HtmlEncode(text ?? "");

        /// <summary>The id and text of each record a search select offers, from its table or entity.</summary>
        List<KeyValuePair<string, string>> SearchOptions(string id)
        {
            var info = SearchEntity == null ? null : (CrmTableInfo)page.Metadata.GetTableInfo(SearchEntity);
            string idField = IdField ?? info?.IdField;
            string[] shown = (ViewField ?? ssViewFields ?? info?.DescriptionField ?? idField).Replace(" ", "").Split(',');
            var where = new[] { SearchSQL, id == null ? null : idField + " = @p0" }.Where(w => !string.IsNullOrEmpty(w));
            return page.Server.Select("SELECT * FROM " + (SearchTable ?? SearchEntity) + (where.Any() ? " WHERE " + string.Join(" AND ", where) : ""), id)
                .Select(r => new KeyValuePair<string, string>(Convert.ToString(r[idField]), string.Join(" ", shown.Select(f => Convert.ToString(r[f])))))
                .ToList();
        }

        public string ToHtml(bool edit, string value)
        {
            string caption = Caption ?? page.Server.Translate("ColNames", Name) + ":";
            string body;
            string change = string.IsNullOrEmpty(OnChangeScript) ? "" : " onchange=\"" + Encode(OnChangeScript) + "\"";
            if (EntryType == 62)
                body = HtmlBody;
            else if (!edit || ReadOnly)
            {
                string text = EntryType == 56 && !string.IsNullOrEmpty(value) ? SearchOptions(value).Select(o => o.Value).FirstOrDefault() : Shown(value);
                body = Encode(text) + (edit ? "<input type=hidden name=\"_HIDDEN" + Name + "\" value=\"" + Encode(value) + "\">" : "");
            }
            else if (EntryType == 21 || EntryType == 56)
            {
                var options = EntryType == 56 ? SearchOptions(null)
                    : page.Server.Codes(LookupFamily).Where(c => !removedLookups.Contains(c)).Select(c => new KeyValuePair<string, string>(c, page.Server.Translate(LookupFamily, c))).ToList();
                var html = new StringBuilder("<select name=\"" + Name + "\"" + change + ">");
                if (AllowBlank) html.Append("<option value=\"\">--None--</option>");
                foreach (var option in options)
                    html.Append("<option value=\"" + Encode(option.Key) + "\"" + (option.Key == value ? " selected" : "") + ">" + Encode(option.Value) + "</option>");
                body = html.Append("</select>").ToString();
            }
            else if (EntryType == 11)
                body = "<textarea name=\"" + Name + "\"" + change + ">" + Encode(value) + "</textarea>";
            else if (EntryType == 45)
                body = "<input type=checkbox name=\"" + Name + "\"" + (string.IsNullOrEmpty(value) ? "" : " checked") + change + ">";
            else
                body = "<input type=text name=\"" + Name + "\" value=\"" + Encode(Shown(value)) + "\"" + (Size > 0 ? " size=" + Size : "")
                    + (MaxLength > 0 ? " maxlength=" + MaxLength : "") + change + ">";
            if (Hidden) return "<input type=hidden name=\"" + Name + "\" value=\"" + Encode(value) + "\">";
            return "<td valign=top><span class=VIEWBOXCAPTION>" + Encode(caption) + (edit && Required && !ReadOnly ? "*" : "")
                + "</span><br><span class=" + (edit ? "EDIT" : "VIEWBOX") + ">" + body + "</span></td>";
        }
    }

    public class CrmEntryGroup : MarshalByRefObject, ICrmEntryGroup
    {
        readonly CrmWebPage page;
        public List<CrmEntry> Entries { get; } = new List<CrmEntry>();

        public CrmEntryGroup(CrmWebPage page, string entityName) { this.page = page; EntityName = entityName; }

        public string CustomContent { get; set; }
        public string Title { get; set; }
        public string EntityName { get; }

        /// <summary>Copies the posted value of each editable entry into the record.</summary>
        public void FillEntityFromContent(IeWareRecord AEntity)
        {
            foreach (var entry in Entries.Where(e => !e.ReadOnly && !e.Hidden))
            {
                string value = page.ContentField(entry.Name);
                if (value != null) AEntity[entry.Name] = value;
            }
        }

        string Render(bool edit, IeWareRecord record, int source)
        {
            var html = new StringBuilder("<table class=CONTENT><tr>");
            bool first = true;
            foreach (var entry in Entries)
            {
                string posted = page.ContentField(entry.Name), value;
                if (page.Overrides.TryGetValue(entry.Name, out var overridden)) value = overridden;
                else if (record != null) value = Convert.ToString(record[entry.Name]);
                else if (source == 0) value = posted ?? entry.DefaultValue;
                else value = string.IsNullOrEmpty(entry.DefaultValue) ? posted : entry.DefaultValue;
                if (entry.NewLine && !first) html.Append("</tr><tr>");
                first = false;
                html.Append(entry.ToHtml(edit, value));
            }
            return html.Append("</tr></table>").Append(CustomContent).ToString();
        }

        public string GetEditHtml(int ADataSource) => Render(true, null, ADataSource);
        public string GetViewHtml(int ADataSource) => Render(false, null, ADataSource);
        public string GetEditHtmlFromEntity(IeWareRecord AEntity) => Render(true, AEntity, -1);
        public string GetViewHtmlFromEntity(IeWareRecord AEntity) => Render(false, AEntity, -1);
        public ICrmEntry GetEntry(string AFieldName) => Entries.FirstOrDefault(e => e.Name == AFieldName);
        public int GetEntryCount() => Entries.Count;
        public ICrmEntry GetEntryByIndex(int index) => Entries[index];

        public bool RemoveEntry(string AFieldName) => Entries.Remove(Entries.FirstOrDefault(e => e.Name == AFieldName));

        public bool AddEntry(ICrmEntry AEntry, int index, bool replace)
        {
            if (replace && index < Entries.Count) Entries[index] = (CrmEntry)AEntry;
            else Entries.Insert(Math.Min(Math.Max(index, 0), Entries.Count), (CrmEntry)AEntry);
            return true;
        }

        /// <summary>The posted search values as SQL conditions: selects match exactly, text by its start.</summary>
        public string GetSqlForSearch() => string.Join(" AND ", Entries
            .Select(e => new { e.Name, e.EntryType, Value = page.ContentField(e.Name) })
            .Where(e => !string.IsNullOrEmpty(e.Value))
            .Select(e => e.Name + (e.EntryType == 21 || e.EntryType == 56 ? " = '" : " LIKE '") + e.Value.Replace("'", "''") + (e.EntryType == 21 || e.EntryType == 56 ? "'" : "%'")));

        /// <summary>False when a required editable entry was posted empty.</summary>
        public bool Validate() => Entries.Where(e => e.Required && !e.ReadOnly && !e.Hidden && e.EntryType != 62)
            .All(e => !string.IsNullOrEmpty(page.ContentField(e.Name)));
    }

    public class CrmGridCol : MarshalByRefObject, ICrmGridColCheckBox
    {
        public CrmGridCol(string fieldName, int type, string family) { FieldName = fieldName; GridColType = type; Family = family; }

        public string Family { get; }
        public string Alignment { get; set; }
        public bool AllowOrderBy { get; set; }
        public string CreateScript { get; set; }
        public string CustomActionFile { get; set; }
        public string CustomFunction { get; set; }
        public string CustomIdField { get; set; }
        public string FieldName { get; set; }
        public int JumpAction { get; set; }
        public string JumpEntity { get; set; }
        public int JumpKey { get; set; }
        public bool OrderByDesc { get; set; }
        public bool ShowHeading { get; set; } = true;
        public bool ShowSelectAsGif { get; set; }
        public bool Visible { get; set; } = true;
        public int GridColType { get; set; }
        public bool ReadOnly { get; set; }
        public string OnClickScript { get; set; }
    }

    public class CrmGrid : MarshalByRefObject, ICrmGrid
    {
        readonly CrmWebPage page;
        readonly string entityName, targetTable;
        public List<CrmGridCol> Columns { get; } = new List<CrmGridCol>();

        public CrmGrid(CrmWebPage page, string entityName, string targetTable) { this.page = page; this.entityName = entityName; this.targetTable = targetTable; }

        public string ExtraRowContent { get; set; }
        public bool ShowNavigationButtons { get; set; }
        public bool ShowTitle { get; set; } = true;
        public string Title { get; set; }
        public string CaptionFamily { get; set; }
        public bool PadBottom { get; set; }
        public int RowsPerScreen { get; set; } = 10;
        public string SelectSql { get; set; }
        public string CountSql { get; set; }
        public string CheckBoxColumn { get; set; }
        public bool ShowSelectUnselectAllBtn { get; set; }
        public string SelectUnselectButtonOnClickScript { get; set; }

        public bool RemoveGridCol(string AFieldName) => Columns.Remove(Columns.FirstOrDefault(c => c.FieldName == AFieldName));
        public ICrmGridCol GetGridCol(string AFieldName) => Columns.FirstOrDefault(c => c.FieldName == AFieldName);
        public ICrmGridCol GetColumnByIndex(int index) => Columns[index];
        public int GetColumnCount() => Columns.Count;

        public bool AddGridCol(ICrmGridCol AGridCol, int index, bool replace)
        {
            if (replace && index < Columns.Count) Columns[index] = (CrmGridCol)AGridCol;
            else Columns.Insert(Math.Min(Math.Max(index, 0), Columns.Count), (CrmGridCol)AGridCol);
            return true;
        }

        /// <summary>Runs the list's SQL (or reads its table) with the filter and renders a page of rows.</summary>
        public string GetViewHtml(string ASQl)
        {
            string sql = string.IsNullOrEmpty(SelectSql) ? "SELECT * FROM " + (targetTable ?? entityName) : SelectSql;
            if (!string.IsNullOrEmpty(ASQl))
                sql += (sql.IndexOf(" WHERE ", StringComparison.OrdinalIgnoreCase) >= 0 ? " AND (" : " WHERE (") + ASQl + ")";
            var rows = page.Server.Select(sql);
            string idField = ((CrmTableInfo)page.Metadata.GetTableInfo(entityName))?.IdField;
            var html = new StringBuilder("<table class=GRID>");
            if (ShowTitle)
                html.Append("<tr><td class=GRIDHEAD colspan=" + Columns.Count + ">" + HttpUtility.HtmlEncode(Title ?? rows.Count + " records") + "</td></tr>");
            html.Append("<tr>");
            foreach (var col in Columns.Where(c => c.Visible))
                html.Append("<th class=GRIDHEAD>" + (col.ShowHeading ? HttpUtility.HtmlEncode(page.Server.Translate("ColNames", col.FieldName)) : "") + "</th>");
            html.Append("</tr>");
            foreach (var row in RowsPerScreen > 0 ? rows.Take(RowsPerScreen) : rows)
            {
                html.Append("<tr class=ROW>");
                foreach (var col in Columns.Where(c => c.Visible))
                    html.Append("<td>" + Cell(col, row, idField) + "</td>");
                html.Append("</tr>");
            }
            if (ShowSelectUnselectAllBtn)
                html.Append("<tr><td colspan=" + Columns.Count + "><input type=checkbox name=hInputSelectDeselect onclick=\""
                    + HttpUtility.HtmlAttributeEncode(SelectUnselectButtonOnClickScript) + "\"></td></tr>");
            return html.Append("</table>").Append(ExtraRowContent).ToString();
        }

        string Cell(CrmGridCol col, Dictionary<string, object> row, string idField)
        {
            row.TryGetValue(col.FieldName, out var raw);
            string value = Convert.ToString(raw);
            if (col.GridColType == 45)
                return "<input type=checkbox name=\"_CKBX" + col.FieldName + "\" value=\"" + Convert.ToString(row[idField]) + "\""
                    + (value != "" ? " checked" : "") + (col.ReadOnly ? " disabled" : "") + ">";
            string text = HttpUtility.HtmlEncode(col.Family != null && value != "" ? page.Server.Translate(col.Family, value) : value);
            if (!string.IsNullOrEmpty(col.CustomFunction))
                return "<a href=\"" + page.Url("432") + "&dotnetdll=" + col.CustomActionFile + "&dotnetfunc=" + col.CustomFunction
                    + "&" + col.CustomIdField + "=" + Convert.ToString(row[col.CustomIdField]) + "\">" + text + "</a>";
            var jump = col.JumpAction != 0 && col.JumpEntity != null ? page.Metadata.GetTableInfo(col.JumpEntity) : null;
            if (jump != null && row.TryGetValue(jump.IdField, out var id))
                return "<a href=\"" + page.UrlSetKeys(col.JumpAction.ToString(), col.JumpKey, Convert.ToInt32(id)) + "\">" + text + "</a>";
            return text;
        }
    }
}
