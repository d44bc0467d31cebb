/*
 * Page that lists the related entities of one relationship link for one source entity and lets the
 * user delete selected links. The constructor restores the link and entity ids from the query
 * string or the session, then configures a grid of the target entity's view columns plus a
 * checkbox column. BuildContents either shows that grid with New, Cancel, Delete and Help buttons,
 * or, when the request carries a delete list, removes those rows in a transaction and sends the
 * browser back to the relationship list. The delete list comes from client script built by
 * DeleteFieldJavaScript, which posts back to this same page.
 */
using System;
using System.Text;
using FensaTec.WebObject;
using FensaTec.Data;
using FensaTec.Controls;
using FensaTec.UI;
using FensaTec.HTML;
using FensaTec.Utils;

namespace RelatedEntities.Relationship
{
    /// <summary>
    /// The maintenance page, run as a web page by deriving from Web.
    /// </summary>
    class RelationshipMaintenance : Web
    {
        /// <summary>
        /// Link definition id, taken from the query string or from the session when missing.
        /// </summary>
        protected int EntityLinkId;
        protected int Entity1Id;
        /// <summary>
        /// Relationship type opposite to the link's own type, passed to the New button.
        /// </summary>
        protected string LinkType;
        protected FensaTec.Controls.List EntityList;

        public RelationshipMaintenance()
        {
            // A delete request skips all grid setup because BuildContents only processes the
            // deletion.
            if ((Dispatch.QueryField(Common.QueryFieldNames.LISTrend_delete) != null) &&
                (Dispatch.QueryField(Common.QueryFieldNames.LISTrend_delete) != ""))
            {
                // Deal with deletion when saving
                return;
            }
            // A missing or non-numeric value leaves the id at 0.
            int.TryParse(Dispatch.QueryField(Common.QueryFieldNames.EntityLinkId), out EntityLinkId);
            int.TryParse(Dispatch.QueryField(Common.QueryFieldNames.Entity1Id), out Entity1Id);
            // Only when both ids are 0 are they restored from the session; if just one is 0, both
            // values, including that 0, are written to the session.
            if ((Entity1Id == 0) && (EntityLinkId == 0))
            {
                object vLink = CurrentUser.SessionRead("Maintenance" + Common.FieldNames.REnL_RelatedEntityLinkId);
                if (vLink != null)
                {
                    int.TryParse(vLink.ToString(), out EntityLinkId);
                }
                object vEntity1 = CurrentUser.SessionRead("Maintenance" + Common.FieldNames.REnD_Entity1Id);
                if (vEntity1 != null)
                {
                    int.TryParse(vEntity1.ToString(), out Entity1Id);
                }
    
            }
            else
            {
                CurrentUser.SessionWrite("Maintenance" + Common.FieldNames.REnL_RelatedEntityLinkId, EntityLinkId.ToString());
                CurrentUser.SessionWrite("Maintenance" + Common.FieldNames.REnD_Entity1Id, Entity1Id.ToString());
            }
                    
            EntityList = new FensaTec.Controls.List(Common.ScreenObjNames.MaintenanceList);
            QuerySelect  vRecSet = GetQuery();
            RelationshipHelper.OpenBoxRelatedEntityDataQuery(this, EntityLinkId, Entity1Id, vRecSet);
            // The type and target entity are read from the current row of the data query before
            // the loop below advances it.
            LinkType = RelationshipHelper.GetOppositeRelationshipType(vRecSet.FieldValue(Common.FieldNames.REnL_Type));
            TableInfo vTabInfo = Metadata.GetTableInfo(vRecSet.FieldValue(Common.FieldNames.REnL_Entity2));
            string vViewName = RelationshipHelper.GetSecurityViewNameForEntity(
                vRecSet.FieldValue(Common.FieldNames.REnL_Entity2), Metadata);
            string vViewColumnsString = RelationshipHelper.GetViewFields(
                vRecSet.FieldValue(Common.FieldNames.REnL_Entity2), Metadata);
            // Spaces are removed before splitting, so "name, city" becomes the columns "name" and
            // "city".
            vViewColumnsString = vViewColumnsString.Replace(" ", "");
            string[] viewColumns = vViewColumnsString.Split(',');
            StringBuilder vIdToBeListed = new StringBuilder();
            // Find the right keys
            while (!vRecSet.Eof())
            {
               if (vIdToBeListed.Length == 0)
                {
                    vIdToBeListed.Append(vRecSet.FieldValue(Common.FieldNames.REnD_Entity2Id));
                }
                else
                {
                    vIdToBeListed.Append(", " + vRecSet.FieldValue(Common.FieldNames.REnD_Entity2Id));
                }
                vRecSet.Next();
            }

            System.Collections.Generic.List<FensaTec.Controls.GridCol> viewColumnObjs = 
                new System.Collections.Generic.List<GridCol>();
            foreach (string viewColumn in viewColumns)
            {
                // Each column links to the target entity's view screen using its action and key.
                GridCol vColObj = new GridCol(viewColumn);
                vColObj.JumpEntity = Common.Helper.GetTableName(vTabInfo);
                vColObj.JumpAction = vTabInfo.ViewAction;
                vColObj.JumpKey = vTabInfo.Key;
                vColObj.AllowOrderBy = true;
                viewColumnObjs.Add(vColObj);
            }

            // Editable checkbox column bound to the deleted field; the delete script reads these
            // checkboxes by name.
            GridColCheckBox vSelect = new GridColCheckBox(Common.FieldNames.REnD_Deleted);
            vSelect.ReadOnly = false;
            // Joins the link data view with the entity's security view on the target id, then
            // limits rows to the collected ids, this source entity and this link.
            string vSQLString = "SELECT * " + 
            " FROM " + Common.ViewNames.ListRelatedEntityData + ", " + vViewName +
            " WHERE " + Common.FieldNames.REnD_Entity2Id + " = " + vTabInfo.IdField +
            " AND " + Common.FieldNames.REnD_Entity2Id + " IN(" + 
                               vIdToBeListed.ToString() + ") AND " +
            Common.FieldNames.REnD_Entity1Id + " = " + Entity1Id + 
            " AND " + Common.FieldNames.REnL_RelatedEntityLinkId + " = " + EntityLinkId;

            // Inserting at index 0 from last to first keeps the view's column order ahead of any
            // existing columns; the checkbox column is added after them.
            for (int i = viewColumnObjs.Count - 1; i > -1; i--)
            {
                EntityList.Insert(0,viewColumnObjs[i]);
            }
            EntityList.Add(vSelect);
            EntityList.SelectSql = vSQLString;
            EntityList.ShowNavigationButtons = true;
            EntityList.ShowSelectUnselectButton = true;
            EntityList.CheckBoxColumn = Common.FieldNames.REnD_Deleted;
            EntityList.SelectUnselectButtonOnClickScript = SelectDeselectAllJavaScript();
            BeenThere = true;
        }

        /// <summary>
        /// Client script that copies the checked state of the select-all box to every delete
        /// checkbox.
        /// </summary>
        private string SelectDeselectAllJavaScript()
        {
            return "var selected=false;for(i=0;i<document.EntryForm.length;i++) {if (document.EntryForm.elements[i].name=='hInputSelectDeselect') {selected=document.EntryForm.elements[i].checked;break;}}for(i=0;i<document.EntryForm.length;i++) {if (document.EntryForm.elements[i].name=='_CKBX" + Common.FieldNames.REnD_Deleted + "') {document.EntryForm.elements[i].checked=selected;}}";
        }

        /// <summary>
        /// Client script that gathers the values of the checked delete checkboxes, applies Math.abs
        /// and joins them with commas, so values 5 and -8 become "5,8".
        /// </summary>
        private string DeleteFieldJavaScript()
        {
            // With nothing selected the script alerts and then submits the form unchanged. If the
            // user confirms, the form action becomes this page with the list appended; if the user
            // cancels, the form is submitted with its current action.
            return 
                "javascript:var schecked='';" +
                "for(i=0;i<document.EntryForm.elements.length;i++) {" +
                "if (document.EntryForm.elements[i].name=='_CKBX" + Common.FieldNames.REnD_Deleted + "') {" + 
                "if (document.EntryForm.elements[i].checked==true) {" +
                "if(schecked==''){" +
                "schecked=Math.abs(document.EntryForm.elements[i].value);" +
                "}else{" +
                "schecked+=','+Math.abs(document.EntryForm.elements[i].value);" +
                "}" +
                "}}}" +
                "if (schecked == '')alert('" + Metadata.GetTranslation(Common.CaptFamilies.RelatedEntityRelationship, Common.Captions.NoRelationshipSelected, true) + "');" + 
                "if ((schecked != '') && (confirm('" + Metadata.GetTranslation(Common.CaptFamilies.RelatedEntityRelationship, Common.Captions.DeleteSelectedRelationships, true) + "'))) {" +
                    "self.document.EntryForm.action='" + 
                        UrlDotNet(ThisDotNetDll, Common.MethodNames.RunRelatedEntityRelationshipMaintenance + "&" + Common.QueryFieldNames.LISTrend_delete + "='+schecked") + 
                    ";self.document.EntryForm.submit();} else self.document.EntryForm.submit();";
        }

        /// <summary>
        /// Deletes the data rows named in the delete query field and returns false only when no
        /// numeric id was found.
        /// </summary>
        private bool SaveChanges()
        {
            QuerySelect vRecSet = GetQuery();
            // Only numeric ids are accepted for the delete list
            string vRequested = Dispatch.QueryField(Common.QueryFieldNames.LISTrend_delete) ?? "";
            StringBuilder vIdList = new StringBuilder();
            // Non-numeric parts are dropped, so "5, 8,x" becomes "5,8".
            foreach (string vId in vRequested.Split(','))
            {
                int vValue;
                if (int.TryParse(vId.Trim(), out vValue))
                {
                    if (vIdList.Length > 0)
                    {
                        vIdList.Append(",");
                    }
                    vIdList.Append(vValue);
                }
            }
            if (vIdList.Length == 0)
            {
                return false;
            }
            // Do the deletes
            vRecSet.SQLCommand = "DELETE FROM " + Common.TableNames.RelatedEntityData +
            " WHERE " + Common.FieldNames.REnD_RelatedEntityDataId + " IN (" + 
            vIdList.ToString() +
            " ) ";
            bool ok = false;
            // If ExecuteNonQuery throws, ok stays false, the finally block rolls back, and the
            // exception goes on to BuildContents, which shows its message.
            Dispatch.StartTransaction();
            try
            {
                vRecSet.ExecuteNonQuery();
                ok = true;
            }
            finally
            {
                if (ok)
                {
                    Dispatch.Commit();
                }
                else
                {
                    Dispatch.Rollback();
                }
            }
            return ok;
        }

        /// <summary>
        /// Chooses between the delete path and the normal grid display; any exception is shown as
        /// the page content.
        /// </summary>
        public override void BuildContents()
        {
            try
            {
                if ((Dispatch.QueryField(Common.QueryFieldNames.LISTrend_delete) != null) &&
                    (Dispatch.QueryField(Common.QueryFieldNames.LISTrend_delete) != ""))
                {
                    // The failure message appears only for an empty or non-numeric list, since a
                    // database error throws instead.
                    if (!SaveChanges())
                    {
                        base.AddError("Relationship removal failure");
                        base.AddUrlButton("Continue", "Continue.gif", UrlDotNet(ThisDotNetDll, Common.MethodNames.RunRelatedEntityRelationshipList));
                        return;
                    }
                    // After a successful delete, a script sends the browser to the relationship
                    // list.
                    AddContent("<script>window.location = '" + UrlDotNet(ThisDotNetDll, Common.MethodNames.RunRelatedEntityRelationshipList) + "';</script>");
                    return;
                }
                AddContent(HTML.Form());

                AddContent(EntityList);

                // Stored under the plain field name, which is a different session key from the
                // "Maintenance"-prefixed one the constructor reads.
                CurrentUser.SessionWrite(Common.FieldNames.REnL_RelatedEntityLinkId, EntityLinkId.ToString());

                // The New screen receives the opposite relationship type computed in the
                // constructor.
                AddUrlButton(
                    "New", 
                    "New.gif", 
                    UrlDotNet(ThisDotNetDll, Common.MethodNames.RunRelatedEntityRelationshipNew + "&" + 
                        Common.QueryFieldNames.RelationshipType + "=" + LinkType));
                AddUrlButton("Cancel", "Cancel.gif", 
                    UrlDotNet(ThisDotNetDll, Common.MethodNames.RunRelatedEntityRelationshipList));
                // The Delete button runs the client script instead of going to a server URL.
                AddUrlButton(Metadata.GetTranslation(Sage.Captions.sFam_Button, Common.Captions.DeleteSelectedRelationships),
                    "Delete.gif", DeleteFieldJavaScript());
                AddHelpButton("help.htm");
            }
            catch (Exception ex)
            {
                AddContent(ex.Message);
            }
        }
    }
}
