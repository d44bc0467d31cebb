/*
 * Creates a related-entity data record that links the current record to another record through a
 * chosen link. The constructor takes the link id once from the session, or else from the posted
 * form, and builds the entry screen around it. The screen has type and link selects that resubmit
 * on change, plus a select for the other record once a link is chosen. The sign of the link id
 * decides which side the current record takes; Validate rejects existing pairs, and SaveChanges
 * writes inside a transaction.
 */
using System;
using System.Text;
using FensaTec.Data;
using FensaTec.Utils;
using FensaTec.WebObject;
using FensaTec.UI;
using FensaTec.Controls;
using RelatedEntities.Common;
using System.Web;

namespace RelatedEntities.Relationship
{
	internal class RelationshipNew : DataPageNew
	{
		/// <summary>
		/// Signed link id: negative puts the current record on the Entity2 side, and 0 means no
		/// link chosen.
		/// </summary>
		private int LinkId;

		#region Constructor
		public RelationshipNew() : base(TableNames.RelatedEntityData, FieldNames.REnD_RelatedEntityDataId, ScreenObjNames.RelatedEntityDataEntry)
		{
			SaveMethod = MethodNames.RunRelatedEntityRelationshipList;
			CancelMethod = MethodNames.RunRelatedEntityRelationshipList;
			DeleteMethod = "";
			UseTabs = false;
			ShowValidationError = false;
			AddTabHead(Metadata.GetTranslation(CaptFamilies.RelatedEntityRelationship, Captions.CreateNewRelationship));
			
			object lSessionLinkId = CurrentUser.SessionRead(FieldNames.REnL_RelatedEntityLinkId);
			if (lSessionLinkId != null) 
			{
				// Cleared after reading, so the session value applies to one request only.
				CurrentUser.SessionWrite(FieldNames.REnL_RelatedEntityLinkId, null);
				Int32.TryParse(lSessionLinkId.ToString(), out LinkId);
			} 
			else
			{
				Int32.TryParse(Dispatch.ContentField(FieldNames.REnD_RelatedEntityLinkId), out LinkId);
			}

			// A failed parse leaves LinkId at 0, and that is the value written back.
			OverrideValue(FieldNames.REnD_RelatedEntityLinkId, LinkId.ToString());

			Int32 lDominantKey = Keys[0];
			TableInfo lTabInfo;

			// Same session lookup as the relationship list, so both pages resolve the same table.
			if (((string)CurrentUser.SessionRead(Sage.FieldNames.sArg_TabGroup.ToString())) == null)
			{
				lTabInfo = Metadata.GetTableInfoFromKey(lDominantKey);
				CurrentUser.SessionWrite(Sage.FieldNames.sArg_TabGroup.ToString(), lTabInfo.Caption);
			}
			else
			{
				lTabInfo = Metadata.GetTableInfo((String)CurrentUser.SessionRead(Sage.FieldNames.sArg_TabGroup.ToString()));
			}

			Record lEntityRecord = RelationshipHelper.GetEntityRecord(this, Helper.GetTableName(lTabInfo), Keys[lDominantKey].ToString());
			EntryGroups[0].Title = Metadata.GetTranslation(Sage.Captions.sFam_WebPicker, Sage.Captions.sCap_For) + " " 
				+ RelationshipHelper.GetEntityDescription((String)CurrentUser.SessionRead(Sage.FieldNames.sArg_TabGroup.ToString()), lEntityRecord, Metadata);

			EntrySelect lType = EntryGroups[0].GetEntry(FieldNames.REnD_Type) as EntrySelect;
			lType.AllowBlank = false;
			lType.Required = true;
			// Changing the type blanks the link id and resubmits, so the link list is rebuilt for
			// the new type.
			lType.OnChangeScript = "document.forms[0]."+ FieldNames.REnD_RelatedEntityLinkId + ".value=null;document.forms[0].submit();";
			String lRelationshipType;

			// A posted type wins over the query-string type sent by the list page's buttons; with
			// neither, parent is used.
			if (Dispatch.ContentField(FieldNames.REnD_Type) != "" && Dispatch.ContentField(FieldNames.REnD_Type) != null)
			{
				lRelationshipType = Dispatch.ContentField(FieldNames.REnD_Type);
			}
			else 
			{
				lRelationshipType = Dispatch.QueryField(QueryFieldNames.RelationshipType);
			}
			
			if (lRelationshipType == null || lRelationshipType == "")
			{
				lRelationshipType = "parent";
			}
			lType.DefaultValue = lRelationshipType;

			EntryAdvSearchSelect lLinkIdSelect = EntryGroups[0].GetEntry(FieldNames.REnD_RelatedEntityLinkId) as EntryAdvSearchSelect;
			// Offers only links of the opposite type whose Entity1 is the current table and whose
			// Entity2 is among the available entities.
			lLinkIdSelect.SearchSql = FieldNames.REnL_Type + "='" + EscapeSql(RelationshipHelper.GetOppositeRelationshipType(lRelationshipType)) 
				+ "' AND " + FieldNames.REnL_Entity1 + " = '" + EscapeSql(Helper.GetTableName(lTabInfo)) 
				+ "' AND " + FieldNames.REnL_Entity2 + " IN (" + RelationshipHelper.GetAvailableEntitiesCommaText(this) + ")";
			lLinkIdSelect.OnChangeScript = ("document.forms[0].submit();");
			lLinkIdSelect.Required = true;
			lLinkIdSelect.NewLine = true;
			lLinkIdSelect.DisableValueHyperlinking = true;

			if (LinkId != 0)
			{
				QuerySelect lLinkQuery = GetQuery();
				lLinkQuery.SQLCommand = @"SELECT " + FieldNames.REnL_Entity1 + ", " + FieldNames.REnL_Entity2
					+ " FROM " + ViewNames.SelectRelatedEntityLinks
					+ " WHERE " + FieldNames.REnL_RelatedEntityLinkId + " = " + LinkId;
				lLinkQuery.ExecuteReader();
				
				EntryAdvSearchSelect entry2 = new EntryAdvSearchSelect(FieldNames.REnD_Entity2Id, lLinkQuery.FieldValue(FieldNames.REnL_Entity2));
				entry2.LookupFamily = lLinkQuery.FieldValue(FieldNames.REnL_Entity2);
				entry2.Required = true;
				entry2.Size = 40;
				entry2.MaxLength = 40;
				entry2.Caption = Metadata.GetTranslation(Sage.Captions.sCap_SSEntities, lLinkQuery.FieldValue(FieldNames.REnL_Entity2)) + ":";
				entry2.ReadOnly = false;
				entry2.ssViewFields = RelationshipHelper.GetViewFields(lLinkQuery.FieldValue(FieldNames.REnL_Entity2), Metadata);
				TableInfo lTableInfo = Metadata.GetTableInfo(lLinkQuery.FieldValue(FieldNames.REnL_Entity2));
				// This call overwrites lLinkQuery's SQL and results, so it must come after every
				// read of the link's Entity2 field.
				entry2.SearchSql = lTableInfo.IdField + " NOT IN (" + GetAlreadyRelatedCommaIdValues(lLinkQuery) + ")";
				EntryGroups[0].Add(entry2);
			}
			
			Entry entry3 = new Entry(FieldNames.REnD_Notes);
			entry3.Size= 60;
			entry3.MaxLength = 200;
			EntryGroups[0].Add(entry3);
		}

		#endregion
		#region Private helpers
		private static String EscapeSql(String aValue)
		{
			return aValue == null ? null : aValue.Replace("'", "''");
		}

		/// <summary>
		/// With LinkId -12, current record 40 and posted record 7, the result is link 12, Entity1
		/// 7, Entity2 40; with LinkId 0 both entity ids are 0.
		/// </summary>
		private void GetIdentifiers(out Int32 oLinkId, out Int32 oEntity1Id, out Int32 oEntity2Id)
		{
			oLinkId = Math.Abs(LinkId);
			
			Int32 lDominantKey = Keys[0];
			Int32 lEntity1Id = 0;
			Int32 lEntity2Id = 0;
			
			if (LinkId > 0)
			{
				lEntity1Id = Keys[lDominantKey];
				Int32.TryParse(Dispatch.ContentField(FieldNames.REnD_Entity2Id), out lEntity2Id);
			}
			else if (LinkId < 0)
			{
				Int32.TryParse(Dispatch.ContentField(FieldNames.REnD_Entity2Id), out lEntity1Id);
				lEntity2Id = Keys[lDominantKey];
			}
			
			oEntity1Id = lEntity1Id;
			oEntity2Id = lEntity2Id;
		}
		
		private string GetAlreadyRelatedCommaIdValues(QuerySelect aQuery)
		{
			// Starting with 0 keeps the NOT IN list non-empty, e.g. "0" alone or "0,15,22".
			StringBuilder sb = new StringBuilder("0");
			
			aQuery.SQLCommand = @"SELECT " + FieldNames.REnD_Entity2Id 
				+" FROM " + ViewNames.ListRelatedEntityData
				+" WHERE " + FieldNames.REnL_RelatedEntityLinkId + " = " + LinkId 
				+" AND " + FieldNames.REnD_Entity1Id + " = " + Keys[Keys[0]];
			aQuery.ExecuteReader();
			while (!aQuery.Eof())
			{
				sb.Append("," + aQuery.FieldValue(FieldNames.REnD_Entity2Id));
				aQuery.Next();
			}
			
			return sb.ToString();
		}
		
		/// <summary>
		/// Looks for a row not marked deleted with the same link and ids, ordered as GetIdentifiers
		/// resolves them.
		/// </summary>
		private bool RelationshipExists()
		{
			Int32 lEntity1Id;
			Int32 lEntity2Id;
			Int32 lLinkId;
			GetIdentifiers(out lLinkId, out lEntity1Id, out lEntity2Id);
			
			QuerySelect lRelQuery = GetQuery();
			lRelQuery.SQLCommand = @"SELECT " + FieldNames.REnD_RelatedEntityDataId 
				+" FROM " + TableNames.RelatedEntityData
				+" WHERE " + FieldNames.REnD_RelatedEntityLinkId + " = " + lLinkId + " AND " 
				+ FieldNames.REnD_Entity1Id + " = " + lEntity1Id + " AND " 
				+ FieldNames.REnD_Entity2Id + " = " + lEntity2Id +
				" AND rend_deleted is NULL ";
			lRelQuery.ExecuteReader();
			if (lRelQuery.Eof()) 
			{
				return false;
			}
			return true;
		}

		private bool IsRecurrentRelationship()
		{
			return false;
		}

		#endregion
		#region Public Methods
		/// <summary>
		/// Runs base validation, then the duplicate check, then the recurrence check; the first
		/// failure adds its error and stops.
		/// </summary>
		public override bool Validate()
		{
			if (!base.Validate())
			{
				AddError(Sage.Captions.sCap_ErrorValidation);
				return false;
			}

			if (RelationshipExists())
			{
				AddError(Captions.RelationshipAlreadyExists);
				return false;
			}
			if (IsRecurrentRelationship())
			{
				AddError(Captions.RelationshipRecurrent);
				return false;
			}

			return true;
		}

		public override bool SaveChanges(bool aIsNew)
		{
			Record entity;
			bool SaveSucceeded = false;

			Dispatch.StartTransaction();
			try
			{
				if (aIsNew || Id < 0)
				{
					entity = new Entity(EntityName);
				}
				else
				{
					entity = FindRecord(EntityName, IdField + " = " +
						Convert.ToString(Id));
				}
				// Reads the link id again from the posted form, so the submitted value is saved,
				// not the constructor's.
				Int32.TryParse(Dispatch.ContentField(FieldNames.REnD_RelatedEntityLinkId), out LinkId);
				Int32 lDominantKey = Keys[0];
				Int32 lSelfId = Keys[lDominantKey];
				// With LinkId 0, neither entity id is set.
				if (LinkId > 0)
				{
					entity.SetField(FieldNames.REnD_Entity1Id, lSelfId);
					entity.SetField(FieldNames.REnD_Entity2Id, Dispatch.ContentField(FieldNames.REnD_Entity2Id));
				}
				else if (LinkId < 0)
				{
					entity.SetField(FieldNames.REnD_Entity1Id, Dispatch.ContentField(FieldNames.REnD_Entity2Id));
					entity.SetField(FieldNames.REnD_Entity2Id, lSelfId);
				}
				entity.SetField(FieldNames.REnD_RelatedEntityLinkId, Math.Abs(LinkId).ToString());
				entity.SetField(FieldNames.REnD_Notes, Dispatch.ContentField(FieldNames.REnD_Notes));
				if (aIsNew || Id < 0)
				{
					entity.SaveChanges();
					Id = entity.RecordId;
				}
				else
				{
					entity.SaveChanges();
				}
				// Success requires a positive id; anything else, including an exception, rolls
				// back.
				SaveSucceeded = Id > 0;
			}
			finally
			{
				// Runs even when an exception escapes, so the transaction always ends and locks
				// are released.
				if (SaveSucceeded)
					Dispatch.Commit();
				else
					Dispatch.Rollback();

				_saveSuccessful = SaveSucceeded;
				entity = null;
				Dispatch.FreeLocks();
			}
			return SaveSucceeded;
		}

		public override void BuildContents()
		{
			try
			{
				base.BuildContents();
				this.AddHelpButton("Help.htm");
			}
			catch (Exception caught)
			{
				AddContent(caught.Message);
			}
		}

		#endregion
	}
}
