/*
 * Provides the static queries and text helpers behind the relationship screens. The Open*Query
 * methods write SQL over vListRelatedEntityData into the caller's QuerySelect and execute it,
 * leaving the caller to read the rows. GetEntityRecord then loads the linked records by id. The
 * other methods resolve view fields, security view names and display text from metadata
 * translations.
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

using RelatedEntities.Common;

namespace RelatedEntities.Relationship
{
	/// <summary>
	/// Summary description for RelationshipHelper.
	/// </summary>
	internal class RelationshipHelper
	{
		#region Methods

		/// <summary>
		/// Loads the aEntityName records whose id field is in aEntityIds, joined with the view
		/// named by GetSecurityViewNameForEntity and ordered by the view fields. For example, ids
		/// 3,7 give &lt;IdField&gt; IN(3,7), while empty ids would give IN().
		/// </summary>
		internal static Record GetEntityRecord(Web aOwner, string aEntityName, string aEntityIds)
		{
			TableInfo tabInfo = aOwner.Metadata.GetTableInfo(aEntityName);
			string sEntityPrimaryKeyField = tabInfo.IdField;
			string viewFields = aOwner.Metadata.GetTranslation(Sage.Captions.sCap_SSViewFields, aEntityName, true);
			string securityViewFields = GetSecurityViewNameForEntity(tabInfo.Caption, aOwner.Metadata);
			Record lstSelectFrom = aOwner.FindRecord(aEntityName + "," + securityViewFields , sEntityPrimaryKeyField + " IN(" + aEntityIds + ") ");
			lstSelectFrom.OrderBy = viewFields;
			return lstSelectFrom;
		}

		/// <summary>
		/// Both values are integers, so they need no escaping; the filter picks one link's data
		/// rows for one source record.
		/// </summary>
		internal static void OpenBoxRelatedEntityDataQuery(Web aOwner, int aEntityLinkId, int aEntity1Id, QuerySelect aQuery)
		{
			aQuery.SQLCommand = "SELECT * FROM " + ViewNames.ListRelatedEntityData + " WHERE " + FieldNames.REnL_RelatedEntityLinkId + 
				" = " + aEntityLinkId.ToString() + " AND " + FieldNames.REnD_Entity1Id + " = " + aEntity1Id.ToString();
			aQuery.ExecuteReader();
		}

		/// <summary>
		/// Returns quoted, comma-separated table names that are primary, allowed and selectable by
		/// the user, such as '','Case'. A table whose checks throw is skipped.
		/// </summary>
		internal static string GetAvailableEntitiesCommaText(Web aOwner)
		{
			StringBuilder builder = new StringBuilder("''"); //add a dummy entry so that we always have something in the clause as if nothing is in it then it returns all data from the view
			TranslationFamily SS_Entities = new TranslationFamily(Sage.Captions.sCap_SSEntities);
			TableInfo aTabInfo;
			foreach (KeyValuePair<string, string> sUserDefTable in SS_Entities)
			{
				try
				{
					aTabInfo = aOwner.Metadata.GetTableInfo(sUserDefTable.Key);
					if (aTabInfo != null && aTabInfo.PrimaryTable)
						if (aOwner.Metadata.TableAllowed(Helper.GetTableName(aTabInfo))) //This check removes any Table that is not Secured
							if (aOwner.CurrentUser.HasRights(Sage.PermissionType.SELECT, Helper.GetTableName(aTabInfo)))
								builder.Append(",'" + Helper.GetTableName(aTabInfo) + "'");
				}
	            catch (Exception)
	            {
                    
	            }
			}
			return builder.ToString();

		}


		/// <summary>
		/// The input is lower-cased, so Company matches. Singular and plural names of cases, orders
		/// and quotes share a view, and other tables fall back to the search-tables translation.
		/// </summary>
		internal static string GetSecurityViewNameForEntity(string aTableName, Metadata aMetadata)
		{
			//This is required as some entities do not have views that Summary prefixed e.g. for companies it is vCompany not vSummaryCompany
			switch ( aTableName.ToLower() )
			{
				case "company":
					return "vSummaryCompany";
				case "person":
					return "vSummaryPerson";
				case "opportunity":
					return "vSummaryOpportunity";
				case "lead":
					return "vSummaryLead";
				case "cases":
					return "vSummaryCase";
				case "case":
					return "vSummaryCase";
				case "account":
					return "vSummaryAccount";
				case "orders":
					return "vSummaryOrder";
				case "quotes":
					return "vSummaryQuote";
				case "order":
					return "vSummaryOrder";
				case "quote":
					return "vSummaryQuote";
				default:
					return aMetadata.GetTranslation(Sage.Captions.sCap_SSSearchTables, aTableName, true);
			}

		}

		/// <summary>
		/// Doubles single quotes for values placed inside quoted SQL literals, so O'Neil becomes
		/// O''Neil; null becomes an empty string.
		/// </summary>
		internal static string EscapeSqlString(string aValue)
		{
			if (aValue == null)
				return "";
			return aValue.Replace("'", "''");
		}

		/// <summary>
		/// Filters by linked table, link type, source id and source table; the three strings are
		/// escaped and the id is an integer.
		/// </summary>
		internal static void OpenListRelatedEntityDataQuery(Web aOwner, string aEntity1Name, string aEntityName, string aLinkType, int aEntity1Id, QuerySelect aQuery)
		{
			aQuery.SQLCommand = "SELECT * FROM " + ViewNames.ListRelatedEntityData + " WHERE " + FieldNames.REnL_Entity2 + 
				" = '" + EscapeSqlString(aEntityName) + "' AND " + FieldNames.REnL_Type + 
				" = '" + EscapeSqlString(aLinkType) + "' AND " + FieldNames.REnD_Entity1Id + " = " + aEntity1Id.ToString()
				+ " AND " + FieldNames.REnL_Entity1 + " = '" + EscapeSqlString(aEntity1Name) + "'";
			aQuery.ExecuteReader();
		}

		/// <summary>
		/// Prefers the relationship-specific field list; when the lookup equals the entity name,
		/// ignoring case, it falls back to the general view fields.
		/// </summary>
		internal static string GetViewFields(string aEntityName, Metadata aMetadata)
		{
			string viewFields = aMetadata.GetTranslation(CaptFamilies.SS_RelViewFields, aEntityName, true);
			if (viewFields.ToLower() == aEntityName.ToLower() )
				viewFields = aMetadata.GetTranslation(Sage.Captions.sCap_SSViewFields, aEntityName, true);
			return viewFields;
		}

		/// <summary>
		/// Treats the whole view-field translation as one field name; case, quotes and orders put
		/// their reference column and ": " in front.
		/// </summary>
		internal static string GetEntityDescription(string aTableName, Record aRecord, Metadata aMetadata)
		{
			string entityDescription = "";
			string viewFields = aMetadata.GetTranslation(Sage.Captions.sCap_SSViewFields, aTableName, true);
			if (aTableName.ToLower() == "case")
				entityDescription = aRecord.GetFieldAsString("case_referenceid") + ": " + aRecord.GetFieldAsString(viewFields);
			else if (aTableName.ToLower() == "quotes")
				entityDescription = aRecord.GetFieldAsString("quot_reference") + ": " + aRecord.GetFieldAsString(viewFields);
			else if (aTableName.ToLower() == "orders")
				entityDescription = aRecord.GetFieldAsString("orde_reference") + ": " + aRecord.GetFieldAsString(viewFields);
			else
				entityDescription = aRecord.GetFieldAsString(viewFields);
			return entityDescription;
		}

		/// <summary>
		/// The first non-empty value starts the text. A value that follows a field whose name
		/// contains _reference is joined with ": ", other values with ", ", and empty values are
		/// dropped. For example, quot_reference, quot_description and quot_status holding Q1, Lamp
		/// and Open give Q1: Lamp, Open.
		/// </summary>
		internal static string GetEntityHoverDescription(string aTableName, Record aRecord, Metadata aMetadata)
		{
			string viewFields = GetViewFields(aTableName, aMetadata);
			viewFields = viewFields.Replace(" ", "");
			string[] fieldsToUse = viewFields.Split(',');
			string fieldValues = "";
			for (int i=0; i<fieldsToUse.Length; i++)
			{
				if (fieldValues == "" || fieldValues == null)
                {

					fieldValues = aRecord.GetFieldAsString(fieldsToUse[i]);
                }
				else if(fieldsToUse[i - 1].ToLower().Contains("_reference"))
                {
                    if(aRecord.GetFieldAsString(fieldsToUse[i]) != "")
					    fieldValues = fieldValues + ": " + aRecord.GetFieldAsString(fieldsToUse[i]);
                }
				else
				{
                    if (aRecord.GetFieldAsString(fieldsToUse[i]) != "")
					    fieldValues = fieldValues + ", " + aRecord.GetFieldAsString(fieldsToUse[i]);
				}
			}
			return fieldValues;
		}

		/// <summary>
		/// Swaps parent and child; any other value, such as sibling or Parent, is returned
		/// unchanged.
		/// </summary>
		internal static string GetOppositeRelationshipType(string aType)
		{
			switch (aType)
			{
				case "parent":
					return "child";
				case "child":
					return "parent";
				default:
					return aType;
			}
		}

        #endregion
    }
}
