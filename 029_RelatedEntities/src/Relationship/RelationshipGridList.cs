/*
 * Renders an HTML grid of the records that one source record is linked to through one link type.
 * ToHtml runs RelationshipHelper's list query and gathers the linked ids into a comma list. It
 * then loads those records and builds a List control whose SELECT joins the relationship view with
 * the linked entity's security view. The constructor only stores its arguments, and each ToHtml
 * call reruns the query.
 */
using System;
using System.Text;
using System.Xml.XPath;

using System.Collections.Generic;

using FensaTec.WebObject;
using FensaTec.Data;
using FensaTec.Utils;
using FensaTec.Controls;
using FensaTec.Blocks;
using FensaTec.UI;

using RelatedEntities.Common;

namespace RelatedEntities.Relationship
{
	/// <summary>
	/// Summary description for RelationshipGridList.
	/// </summary>

	internal class RelationshipGridList
	{
		private Web Owner;
		private int Entity1Id;
		private string EntityName;
		private string LinkType;
		private string Entity1Name;
		// Constructor
		public RelationshipGridList( Web aOwner, int aEntity1Id, string aEntityName, string aLinkType, string aEntity1Name)
		{
			Owner = aOwner;
			Entity1Id = aEntity1Id;
			EntityName = aEntityName;
			LinkType = aLinkType;
			Entity1Name = aEntity1Name;

		}

		public string ToHtml()
		{
			QuerySelect query = Owner.GetQuery();

			RelationshipHelper.OpenListRelatedEntityDataQuery(Owner, Entity1Name, EntityName, LinkType, Entity1Id, query);
            // With no linked rows there is no grid, so the caller gets an empty string.
            if (query.Eof())
                return "";
            else 
            {
                StringBuilder linkedEntities = new StringBuilder();
                string oppTableType = null;
				while(!query.Eof())
				{

					// The query restricts renl_entity2 to EntityName, so the first row's value
					// gives the linked table for every row.
					if (linkedEntities.Length == 0)
					{
						oppTableType = query.FieldValue(FieldNames.REnL_Entity2);
						string populator = Owner.Metadata.GetTranslation(CaptFamilies.RelatedEntityLink, query.FieldValue(FieldNames.REnL_Relationship));
						string entityDesc = query.FieldValue(FieldNames.REnL_Description);
						linkedEntities.Append(query.FieldValue(FieldNames.REnD_Entity2Id));
					}
					else
					{
						// Rows with linked ids 12, 15 and 20 give the text 12,15,20, which
						// GetEntityRecord places inside an IN clause; the early return above means
						// the text is never empty.
						linkedEntities.Append("," + query.FieldValue(FieldNames.REnD_Entity2Id));
					}
					query.Next();
				}
			
				List list = new List(ScreenObjNames.EntityList);
				string viewFields = RelationshipHelper.GetViewFields(oppTableType, Owner.Metadata);
				viewFields = viewFields.Replace(" ", "");
				string[] fieldsToUse = viewFields.Split(',');
				// The relationship column comes first; each view-field column then jumps to the
				// linked table's view action, keyed by that table's key.
				GridCol gridCol = new GridCol(FieldNames.REnL_Relationship);
				list.Add(gridCol);
				TableInfo tabInfo = Owner.Metadata.GetTableInfo(oppTableType);
				for(int i=0;i<fieldsToUse.Length;i++)
				{
					gridCol = new GridCol(fieldsToUse[i]);
					gridCol.JumpEntity = Helper.GetTableName(tabInfo);
					gridCol.JumpAction = tabInfo.ViewAction;
					gridCol.JumpKey = tabInfo.Key;
					gridCol.AllowOrderBy = true; 
					list.Add(gridCol);
				}
				Record lstSelectFrom = RelationshipHelper.GetEntityRecord(Owner, oppTableType, linkedEntities.ToString());
				// More than one record uses RecordsFound from the E-prefixed family. One or zero
				// uses the Name caption, except for orders and quotes, which use RecordFound from
				// the table's own family.
				if(lstSelectFrom.RecordCount > 1)
				{
					list.Title = lstSelectFrom.RecordCount + " " + Owner.Metadata.GetTranslation("E" + oppTableType, "RecordsFound");
				}
				else
				{
					if (oppTableType.ToLower() != "orders" && oppTableType.ToLower() != "quotes")
						list.Title = lstSelectFrom.RecordCount + " " + Owner.Metadata.GetTranslation("E" + oppTableType, "Name");
                    else 
                        list.Title = lstSelectFrom.RecordCount + " " + Owner.Metadata.GetTranslation(oppTableType, "RecordFound");
				}
				string securityViewFields = RelationshipHelper.GetSecurityViewNameForEntity(oppTableType, Owner.Metadata);
				// String values go through EscapeSqlString, while Entity1Id is an integer and is
				// inserted directly; the linked id is joined to the security view's id field.
				list.SelectSql = "SELECT * FROM " + ViewNames.ListRelatedEntityData + ", "+securityViewFields+" WHERE " + FieldNames.REnD_Entity2Id + 
					" = " + tabInfo.IdField + " AND " + FieldNames.REnL_Entity2 + 
					" = '" + RelationshipHelper.EscapeSqlString(EntityName) + "' AND " + FieldNames.REnL_Type + 
					" = '" + RelationshipHelper.EscapeSqlString(LinkType) + "' AND " + FieldNames.REnD_Entity1Id + " = " + Entity1Id +
					" AND " + FieldNames.REnL_Entity1 + " = '" + RelationshipHelper.EscapeSqlString(Entity1Name) + "'";

				// Rows per screen equals the record count, so every linked record shows on one
				// page.
				list.RowsPerScreen = lstSelectFrom.RecordCount;

				return ((UIObject)list).ToHtml();
			}
		}
	}
}
