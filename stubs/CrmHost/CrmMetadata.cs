// Stand-in for the CRM's metadata objects (ICrmMetadata, ICrmTableInfo, ICrmTranslationFamily):
// tables, fields, screens, lists and captions read from the custom_* tables of the database.
using System;
using System.Collections.Generic;
using System.Linq;
using FensaTec.Wrapper;

namespace CrmHost
{
    public class CrmMetadata : MarshalByRefObject, ICrmMetadata
    {
        readonly CrmWebPage page;
        CrmServer Server => page.Server;

        public CrmMetadata(CrmWebPage page) { this.page = page; }

        public ICrmEntryGroup GetScreen(string AScreenName)
        {
            var screen = Server.First("SELECT * FROM custom_screenobjects WHERE cobj_name = @p0 AND cobj_type = 'Screen'", AScreenName);
            if (screen == null) return null;
            var group = new CrmEntryGroup(page, (string)screen["cobj_entityname"]);
            foreach (var row in Server.Select("SELECT * FROM custom_screens WHERE seap_searchboxname = @p0 ORDER BY seap_order", AScreenName))
            {
                var entry = (CrmEntry)CreateEntry((string)row["seap_colname"]);
                entry.NewLine = Convert.ToInt32(row["seap_newline"] ?? 0) == 1;
                entry.Required = Convert.ToInt32(row["seap_required"] ?? 0) == 1;
                entry.ReadOnly = Convert.ToInt32(row["seap_readonly"] ?? 0) == 1;
                group.Entries.Add(entry);
            }
            return group;
        }

        public ICrmGrid GetGrid(string AGridName)
        {
            var list = Server.First("SELECT * FROM custom_screenobjects WHERE cobj_name = @p0 AND cobj_type = 'List'", AGridName);
            if (list == null) return null;
            var grid = new CrmGrid(page, (string)list["cobj_entityname"], (string)list["cobj_targettable"]);
            foreach (var row in Server.Select("SELECT * FROM custom_lists WHERE grip_gridname = @p0 ORDER BY grip_order", AGridName))
            {
                var col = (CrmGridCol)CreateGridCol((string)row["grip_colname"]);
                col.CustomActionFile = (string)row["grip_customaction"];
                col.CustomFunction = (string)row["grip_customfunction"];
                col.CustomIdField = (string)row["grip_customidfield"];
                grid.Columns.Add(col);
            }
            return grid;
        }

        public ICrmTableInfo GetTableInfo(string ATableName) =>
            CrmTableInfo.From(Server.First("SELECT * FROM custom_tables WHERE bord_name = @p0 OR bord_caption = @p0", ATableName));

        public ICrmTableInfo GetTableInfoFromKey(int KeyIndex) =>
            CrmTableInfo.From(Server.First("SELECT * FROM custom_tables WHERE bord_key = @p0", KeyIndex));

        /// <summary>The field's custom_edits row: its entry type, caption family and search settings.</summary>
        public ICrmEntry CreateEntry(string AFieldName)
        {
            var edit = Server.First("SELECT * FROM custom_edits WHERE colp_colname = @p0", AFieldName);
            var entry = new CrmEntry(page, AFieldName, edit == null ? 10 : Convert.ToInt32(edit["colp_entrytype"]));
            if (edit != null)
            {
                entry.LookupFamily = FamilyOf(edit);
                entry.SearchEntity = (string)edit["colp_searchentity"];
                entry.SearchTable = (string)edit["colp_searchtable"];
                entry.IdField = (string)edit["colp_searchidfield"];
                entry.ViewField = (string)edit["colp_viewfield"];
                entry.Size = Convert.ToInt32(edit["colp_size"] ?? 0);
                entry.MaxLength = Convert.ToInt32(edit["colp_maxlength"] ?? 0);
            }
            return entry;
        }

        public ICrmEntry CreateEntryType(string AFieldName, int AType)
        {
            var entry = (CrmEntry)CreateEntry(AFieldName);
            entry.EntryType = AType;
            return entry;
        }

        public ICrmGridCol CreateGridCol(string AFieldName) =>
            new CrmGridCol(AFieldName, 0, FamilyOf(Server.First("SELECT * FROM custom_edits WHERE colp_colname = @p0", AFieldName)));

        public ICrmGridCol CreateGridColType(string AFieldName, int AType)
        {
            var col = (CrmGridCol)CreateGridCol(AFieldName);
            col.GridColType = AType;
            return col;
        }

        /// <summary>A select field's values are caption codes of its family, named after the field unless set.</summary>
        static string FamilyOf(Dictionary<string, object> edit) =>
            edit == null ? null : (string)edit["colp_lookupfamily"] ?? (Convert.ToInt32(edit["colp_entrytype"]) == 21 ? (string)edit["colp_colname"] : null);

        public string GetTrans(string AFamily, string ACode) => Server.Translate(AFamily, ACode);
        public string GetTrans(string AFamily, string ACode, bool ANoHotTranslate) => Server.Translate(AFamily, ACode);
        public ICrmTranslationFamily GetTranslationFamily(string aFamilyName) => new CrmTranslationFamily(Server, aFamilyName);
        // The stand-in keeps no table-level security: every table is open to the user.
        public bool TableAllowed(string ATableName) => true;
        public string GetParam(string AParamName) => throw CrmWebPage.Unsupported();
    }

    public class CrmTableInfo : MarshalByRefObject, ICrmTableInfo
    {
        Dictionary<string, object> row;
        string Text(string column) => row[column] as string ?? "";

        public static CrmTableInfo From(Dictionary<string, object> row) => row == null ? null : new CrmTableInfo { row = row };

        public string Caption => Text("bord_caption");
        public string ChannelField => Text("bord_channelfield");
        public string CompanyField => Text("bord_companyfield");
        public int Id => Convert.ToInt32(row["bord_tableid"]);
        public string IdField => Text("bord_idfield");
        public string Name => Text("bord_name");
        public string PersonField => Text("bord_personfield");
        public string Prefix => Text("bord_prefix");
        public bool PrimaryTable => Convert.ToInt32(row["bord_primary"] ?? 0) == 1;
        public string UserField => Text("bord_userfield");
        public int ViewAction => Convert.ToInt32(row["bord_viewaction"] ?? 0);
        public string DescriptionField => Text("bord_descriptionfield");
        public int key => Convert.ToInt32(row["bord_key"] ?? 0);
        public string EntityKind => row["bord_entitykind"] as string;
        public string ViewFileName => Text("bord_viewfilename");
        public string ViewMethod => Text("bord_viewmethod");
    }

    public class CrmTranslationFamily : MarshalByRefObject, ICrmTranslationFamily
    {
        readonly CrmServer server;
        readonly string family;

        public CrmTranslationFamily(CrmServer server, string family) { this.server = server; this.family = family; }

        public void AddTranslation(string aCode, string aTranslation, bool aReplace) => server.AddCaption(family, aCode, aTranslation, aReplace);
        public string GetTranslation(string aCode) => server.Translate(family, aCode);
        public void RemoveItem(string aCode) => server.RemoveCaption(family, aCode);
        public string GetCodeByIndex(int Index) => server.Codes(family)[Index];
        public int GetCount() => server.Codes(family).Count;
    }
}
