/*
 * Renders the relationships tab for the record picked by the dominant key: new-relationship
 * buttons, then one section per relationship type. A section holds either one grid per related
 * entity or boxes laid out five to a row. The table comes from the tab group name kept in the
 * session, which this page normalises and writes, and the new-relationship page reads the same
 * value. The constructor clears the session link id, so the new-relationship page falls back to
 * the posted link id.
 */
using System;
using System.Collections.Generic;
using System.Web;
using FensaTec.WebObject;
using FensaTec.Data;
using FensaTec.Utils;
using FensaTec.UI;
using RelatedEntities.Common;
using FensaTec.HTML;

namespace RelatedEntities.Relationship
{
	class RelationshipList : Web
	{
		/// <summary>
		/// Id of the shown record, set in GetTabInfoAndDomKey; the list layout passes it to every
		/// grid, so it must be set before AddRelationshipLists runs.
		/// </summary>
		private int Entity1Id;
		#region Constructor

		public RelationshipList()
		{
			CurrentUser.SessionWrite(FieldNames.REnL_RelatedEntityLinkId, null);
			Helper.InitRelatedEntititesLookupFamily(this);
		}
		#endregion
		#region Private Helpers
		/// <summary>
		/// Adds one image link for each relationship type key that is parent, child or sibling,
		/// each opening the new-relationship page with that type in the query string; other keys
		/// add nothing.
		/// </summary>
		private string GetButtons()
		{
			HorizontalPanel hpButtons = new HorizontalPanel();
			TranslationFamily relTypeLookupFamily = new TranslationFamily(FieldNames.REnD_Type);
			List<RelationshipGridBox> hBox = new List<RelationshipGridBox>();
			foreach (KeyValuePair<String, String> translation in relTypeLookupFamily)
			{
				switch (translation.Key)
				{
					case "parent":
					{	
						String lButtonLink = UrlDotNet(ThisDotNetDll, MethodNames.RunRelatedEntityRelationshipNew)
							+ "&" + QueryFieldNames.RelationshipType + "=parent";
						ImageLink lButton1 = new ImageLink(CurrentUser.VirtualImgPath()
							+ "Buttons/" + ImageNames.NewParent, "", lButtonLink);
						lButton1.ImageObject.AddAttribute("ALT", Metadata.GetTranslation(CaptFamilies.RelatedEntityRelationship, Captions.NewParent, true));
						hpButtons.Add(new VerticalPanel(lButton1));
						break;
					}
					case "child":
					{
						String lButtonLink = UrlDotNet(ThisDotNetDll, MethodNames.RunRelatedEntityRelationshipNew)
							+ "&" + QueryFieldNames.RelationshipType + "=child";
						ImageLink lButton2 = new ImageLink(CurrentUser.VirtualImgPath()
							+ "Buttons/" + ImageNames.NewChild, "", lButtonLink);
						lButton2.ImageObject.AddAttribute("ALT", Metadata.GetTranslation(CaptFamilies.RelatedEntityRelationship, Captions.NewChild, true));
						hpButtons.Add(new VerticalPanel(lButton2));
						break;
					}
					case "sibling":
					{
						String lButtonLink = UrlDotNet(ThisDotNetDll, MethodNames.RunRelatedEntityRelationshipNew)
							+ "&" + QueryFieldNames.RelationshipType + "=sibling";
						ImageLink lButton3 = new ImageLink(CurrentUser.VirtualImgPath()
							+ "Buttons/" + ImageNames.NewSibling, "", lButtonLink);
						lButton3.ImageObject.AddAttribute("ALT", Metadata.GetTranslation(CaptFamilies.RelatedEntityRelationship, Captions.NewSibling, true));
						hpButtons.Add(new VerticalPanel(lButton3));
						break;
					}
					default:
						continue;
				}
			}
			
			HTMLString hsHelp = new HTMLString(GetHelpButton("help.htm", false, true));
			// hpHelp is the same panel as hpButtons, so the help button joins the button row.
			HorizontalPanel hpHelp = hpButtons;
			VerticalPanel vpNewPanel = new VerticalPanel(hsHelp);
			hpHelp.Add(vpNewPanel);
			
			ContentBox cbBox = new ContentBox(hpButtons);
			cbBox.AddAttribute("WIDTH", "125px");
			cbBox.AddAttribute("HEIGHT", "30px");
			
			return cbBox.ToHtml() + "<TABLE WIDTH=100% HEIGHT=10px><TR><TD></TD></TR></TABLE>"; 
		}
		private string GetHorizontalLine()
		{
			ImageObject ioHorizontalLine = new ImageObject(CurrentUser.VirtualImgPath()
				+ "Backgrounds/RelationshipsLine.JPG");
			ioHorizontalLine.AddAttribute("style", "width:100%;");
			
			return ioHorizontalLine.ToHtml() + "<br>";
		}
		/// <summary>
		/// Builds the heading for one type from its opposite type, used for both the icon and the
		/// caption. If the opposite is "child", the icon is childrelationships.gif and the caption
		/// is the ChildOf text plus the entity name. An opposite the switch does not match returns
		/// an empty string, so no heading is shown.
		/// </summary>
		private String GetSectionTitle(String aEntityName, String aType)
		{
			HorizontalPanel lHorizontalPanel  = new HorizontalPanel();
			String lIconName = RelationshipHelper.GetOppositeRelationshipType(aType).ToLower() + "relationships.gif";
			
			ImageObject lImageObject = new ImageObject(CurrentUser.VirtualImgPath() 
				+ "Icons/" + lIconName);
			ImageObject lImageObjectAttribute = lImageObject;
			String imageObjectAttribute = "ALT";
			
			lImageObjectAttribute.AddAttribute(imageObjectAttribute, aEntityName + " - " 
				+ Metadata.GetTranslation(FieldNames.REnD_Type, RelationshipHelper.GetOppositeRelationshipType(aType), true) 
				+ " " + Metadata.GetTranslation(Sage.Captions.sFam_GenCaptions, Captions.Relationships, true)); 
			
			lHorizontalPanel.Add(lImageObject);
			String captionText;

			switch (RelationshipHelper.GetOppositeRelationshipType(aType)) 
			{
				case "parent":
					captionText = Metadata.GetTranslation(CaptFamilies.RelatedEntityRelationship, Captions.ParentOf) + " " + aEntityName; 
					break;
				case "sibling":
					captionText = Metadata.GetTranslation(CaptFamilies.RelatedEntityRelationship, Captions.SiblingOf) + " " + aEntityName;
					break;
				case "child":
					captionText = Metadata.GetTranslation(CaptFamilies.RelatedEntityRelationship, Captions.ChildOf) + " " + aEntityName;
					break;
				default:
					return "";
			}
			
			HTMLString hsRelationshipType = new HTMLString(captionText);
			lHorizontalPanel.Add(hsRelationshipType);
			lHorizontalPanel.AddAttribute("CLASS", "RESectionTitle");
			ContentBox lContentBox = new ContentBox(lHorizontalPanel);
			
			return lContentBox.ToHtml();
		}
		
		/// <summary>
		/// Doubles single quotes so the value can sit inside a quoted SQL literal; null stays null.
		/// </summary>
		private static String EscapeSql(String aValue)
		{
			return aValue == null ? null : aValue.Replace("'", "''");
		}
		
		/// <summary>
		/// Reopens the given query on the distinct Entity1 id and link id pairs for this table
		/// name, type and record id, leaving the caller to walk it with Eof and Next.
		/// </summary>
		private void OpenEntityLinksQuery(String aEntity1Name, String aType,Int32 aEntity1Id, QuerySelect aQuery)
		{	
			aQuery.SQLCommand = @"SELECT DISTINCT " + FieldNames.REnD_Entity1Id + ", " + FieldNames.REnL_RelatedEntityLinkId
				+ " FROM " + ViewNames.ListRelatedEntityData 
				+ " WHERE " + FieldNames.REnL_Entity1 + " = '" + EscapeSql(aEntity1Name) 
				+ "' AND " + FieldNames.REnL_Type + " = '" + EscapeSql(aType)
				+ "' AND " + FieldNames.REnD_Entity1Id + " = " + aEntity1Id.ToString();
			aQuery.ExecuteReader();
		}
		
		#endregion
		#region BuildContents
		
		public override void BuildContents()
		{
			try
			{
				Int32 lDominantKey;
				TableInfo lTabInfo;
				
				GetTabInfoAndDomKey(out lDominantKey, out lTabInfo);

				// The tab caption loses its plural s for orders, quotes and cases before tabs are
				// drawn.
				GetTabs(fixTabGroupName(lTabInfo.Caption));
				AddContent(GetButtons());
				
				Record lEntityRecord = RelationshipHelper.GetEntityRecord(this, Helper.GetTableName(lTabInfo), Keys[lDominantKey].ToString());
				
				// Any REListMode other than list, including none, gives the box layout.
				if (Dispatch.QueryField("REListMode") == "list")
				{
					AddRelationshipLists(lTabInfo, lEntityRecord);
				}
				else
				{
					AddRelationshipBoxes(lTabInfo, lEntityRecord);
				}
			}
			catch (Exception ex)
			{	
				AddContent(ex.Message);
			}
		}

		/// <summary>
		/// Keys[0] is an index into Keys, and the value there is the current record's id. A tab
		/// group name from the request replaces the session value, with quote and order turned into
		/// quotes and orders. With no stored name, the table comes from the dominant key and its
		/// caption is stored for later requests.
		/// </summary>
		private void GetTabInfoAndDomKey(out int lDominantKey, out TableInfo lTabInfo)
		{
			if (Dispatch.TabGroupName != null && Dispatch.TabGroupName != "")
			{
				String sTabGroup = Dispatch.TabGroupName;
				if (sTabGroup.ToLower() == "quote" || sTabGroup.ToLower() == "order")
				{
					sTabGroup += "s"; 
				}
				CurrentUser.SessionWrite(Sage.FieldNames.sArg_TabGroup.ToString(), sTabGroup);
			}

			lDominantKey = Keys[0];
			Entity1Id = Keys[lDominantKey];

			if (((string)CurrentUser.SessionRead(Sage.FieldNames.sArg_TabGroup.ToString())) == null)
			{
				lTabInfo = Metadata.GetTableInfoFromKey(lDominantKey);
				CurrentUser.SessionWrite(Sage.FieldNames.sArg_TabGroup.ToString(), lTabInfo.Caption);
			}
			else
			{
				lTabInfo = Metadata.GetTableInfo((String)CurrentUser.SessionRead(Sage.FieldNames.sArg_TabGroup.ToString()));
			}
		}
		/// <summary>
		/// Case-insensitive reverse of the plural form, e.g. Orders becomes Order; other names are
		/// returned unchanged.
		/// </summary>
		private String fixTabGroupName(String name)
		{
			if (name.ToLower() == "orders" || name.ToLower() == "quotes" || name.ToLower() == "cases") 
			{
				return name.Substring(0, name.Length - 1);
			}
			return name;
		}

		/// <summary>
		/// Types are gathered with Insert(0), so they are handled in reverse of the lookup family's
		/// order. Grids that render empty are dropped, the section title appears only before the
		/// first non-empty grid, and the panel is added even when no grid rendered.
		/// </summary>
		private void AddRelationshipLists(TableInfo lTabInfo, Record lEntityRecord) 
		{
			TranslationFamily relTypeLookupFamily = new TranslationFamily(FieldNames.REnD_Type);
			List<RelationshipGridList> hGrids = new List<RelationshipGridList>();
			List<String> relationshipTypeList = new List<String>();
			foreach (KeyValuePair<String, String> translation in relTypeLookupFamily)
			{
				relationshipTypeList.Insert(0, translation.Key);
			}
			
			foreach (String relationshipType in relationshipTypeList)
			{
				TranslationFamily relEntitiesLookupFamily = new TranslationFamily(CaptFamilies.RelatedEntities);
				hGrids.Clear();
				foreach (KeyValuePair<String, String> translation in relEntitiesLookupFamily)
				{
					hGrids.Add(new RelationshipGridList(this, Entity1Id, translation.Key, relationshipType, Helper.GetTableName(lTabInfo)));
				}
				
				Int32 counter = 0;
				VerticalPanel vpBoxes = new VerticalPanel();
				
				foreach (RelationshipGridList g in hGrids)
				{
					HTMLString hsGrid = new HTMLString(g.ToHtml());
					if (counter == 0 && hsGrid.ToHtml() != "")
					{
						// The translated table name is used as the field whose value labels the
						// record in the heading.
						String lTableTitle = Metadata.GetTranslation(Sage.Captions.sCap_SSViewFields, Helper.GetTableName(lTabInfo), true);
						AddContent(GetSectionTitle(lEntityRecord.GetFieldAsString(lTableTitle), relationshipType));
					}
					if (hsGrid.ToHtml() != "")
					{
						vpBoxes.Add(hsGrid);
						counter++;
					}
				}
				vpBoxes.AddAttribute("WIDTH", "100%");
				vpBoxes.AddAttribute("CELLPADDING", "0");
				vpBoxes.AddAttribute("CELLSPACING", "1");
				AddContent(vpBoxes.ToHtml());
			}
		}

		/// <summary>
		/// Like AddRelationshipLists, but builds one box per link row from OpenEntityLinksQuery,
		/// looked up by the record's IdField value, in rows of five.
		/// </summary>
		private void AddRelationshipBoxes(TableInfo lTabInfo, Record lEntityRecord) 
		{
			TranslationFamily relTypeLookupFamily = new TranslationFamily(FieldNames.REnD_Type);
			List<RelationshipGridBox> hBox = new List<RelationshipGridBox>();
			List<String> relationshipTypeList = new List<String>();
			foreach (KeyValuePair<String, String> translation in relTypeLookupFamily)
			{
				relationshipTypeList.Insert(0, translation.Key);
			}
			
			// One query object is reopened for each type, so each pass reads all its rows before
			// the next OpenEntityLinksQuery.
			QuerySelect lEntityLinksQuery = GetQuery();
			foreach (String relationshipType in relationshipTypeList)
			{
				OpenEntityLinksQuery(Helper.GetTableName(lTabInfo), relationshipType, Convert.ToInt32(lEntityRecord.GetFieldAsString(lTabInfo.IdField)), lEntityLinksQuery);

				hBox.Clear();
				while (!lEntityLinksQuery.Eof())
				{
					hBox.Add(new RelationshipGridBox(this, 
						Convert.ToInt32(lEntityLinksQuery.FieldValue(FieldNames.REnD_Entity1Id)), 
						Convert.ToInt32(lEntityLinksQuery.FieldValue(FieldNames.REnL_RelatedEntityLinkId))));
					lEntityLinksQuery.Next();
				}
			
				Int32 counter = 0;
				HorizontalPanel hpBoxes = new HorizontalPanel();
				VerticalPanel vpBoxes = new VerticalPanel();
				
				foreach (RelationshipGridBox b in hBox)
				{
					HTMLString hsBox = new HTMLString(b.ToHtml());
					if (counter == 0 && hsBox.ToHtml() != "")
					{
						String lSectionTitle = RelationshipHelper.GetEntityDescription(Helper.GetTableName(lTabInfo), lEntityRecord, Metadata);
						AddContent(GetSectionTitle(lSectionTitle, relationshipType));
					}
					if (hsBox.ToHtml() != "")
					{
						hpBoxes.Add(hsBox);
						counter++;
					}
					if (counter > 0 && counter % 5 == 0)
					{
						vpBoxes.Add(hpBoxes);
						hpBoxes = new HorizontalPanel();
					}
				}
				
				// Pads a short last row to five. With 3 boxes, two empty boxes are added and 3 % 5
				// is not zero, so the row is appended. With 7, the loop runs zero times and the
				// row of 2 is appended unpadded. With none, five empty boxes are built but 0 % 5
				// is zero, so nothing is appended.
				for (int i = 0; i < (5 - counter); i++)
				{
					RelationshipGridBox lEmptyBox = new RelationshipGridBox(null, 0, 0);
					HTMLString hsBox = new HTMLString(lEmptyBox.GetEmptyBox());
					hpBoxes.Add(hsBox);
				}
				if (counter % 5 != 0)
				{
					vpBoxes.Add(hpBoxes);
				}
				AddContent(vpBoxes.ToHtml());
			}
		}
		#endregion
	}
}
