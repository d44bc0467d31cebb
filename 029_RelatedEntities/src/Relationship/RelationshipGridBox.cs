/*
 * Renders one related-entity box as an HTML table fragment for a single relationship link of one
 * entity. ToHtml reads the link's data rows, gathering the target entity type, colour, caption and
 * description from the first row and every target id and note from all rows. It then loads those
 * target entities and writes a header row followed by one row per entity. GetTableStart opens the
 * nested tables that both ToHtml and GetEmptyBox later close. The header's maintenance button
 * opens RelationshipMaintenance for the same link id and entity id.
 */
using System;
using System.Text;
using FensaTec.WebObject;
using FensaTec.Data;
using FensaTec.Utils;
using FensaTec.UI;

namespace RelatedEntities.Relationship    
{
    /// <summary>
    /// Builds the box markup for one source entity and one relationship link, using the owning page
    /// for queries, metadata, translations and URLs.
    /// </summary>
    public class RelationshipGridBox
    {
        /// <summary>
        /// Page that supplies the database query, metadata, current user and URL helpers for every
        /// method here.
        /// </summary>
        private Web     Owner;
        /// <summary>
        /// Id of the entity whose relationships are shown; it is passed to the data query and to
        /// the maintenance URL.
        /// </summary>
        private int     Entity1Id;
        /// <summary>
        /// Id of the relationship link definition; together with Entity1Id it selects the rows that
        /// ToHtml shows.
        /// </summary>
        private int     EntityLinkId;

        public RelationshipGridBox(Web aOwner, int aEntity1Id, int aEntityLinkId)
        {
            Owner = aOwner;
            Entity1Id = aEntity1Id;
            EntityLinkId = aEntityLinkId;
        }

        /// <summary>
        /// Returns a box of the same size with one blank row, for callers that need a placeholder.
        /// </summary>
        public string GetEmptyBox()
        {
            // Closes the inner table, the shadowed cell and the outer table that GetTableStart
            // opened, so the tags balance.
            return GetTableStart() + 
                "<TR>" + 
                    "<TD width=15% height=30>" + 
                    "</TD>" + 
                    "<TD width=70% height=30>" + 
                    "</TD>" + 
                    "<TD width=15% height=30>" + 
                    "</TD>" + 
                "</TR>" + 
                "</TABLE>" + 
            "</TD>" + 
            "</TABLE>";
        }

        /// <summary>
        /// Opens a 193-pixel outer table, a shadowed cell and an inner borderless table; each
        /// caller must close these three in reverse order.
        /// </summary>
        private string GetTableStart()
        {
            return "<TABLE width=193>" +
                "<TD class=REShadowed valign=top>" + 
                "<TABLE cellSpacing=0 cellPadding=0 border=0> ";
        }

        /// <summary>
        /// Builds the coloured header row: entity icon on the left, caption link in the middle and
        /// maintenance button on the right, in a 15/70/15 split.
        /// </summary>
        private string GetHeaderHtml(string aCaption, string aEntityCode, string aMaintenanceIcon, string aMaintenanceUrl, 
            string aColor, string aDescription)
        {
            // Create the image object for the maintenance button
            ImageLink MaintenanceButton = new ImageLink(Owner.CurrentUser.VirtualImgPath() + @"Buttons\" + aMaintenanceIcon, "", aMaintenanceUrl);
            // The button's alt text is the translated maintain-relationship caption.
            MaintenanceButton.ImageObject.AddAttribute("ALT", Owner.Metadata.GetTranslation(Common.CaptFamilies.RelatedEntityRelationship, Common.Captions.MaintainRelationship, true));

            // Create the entity icon
            ImageObject EntityIconButton = new ImageObject(Owner.CurrentUser.VirtualImgPath() + @"Icons\related_" + aEntityCode + ".gif");
            // The icon file is chosen from the entity code, so code "x" loads related_x.gif. Its
            // tooltip is the translated entity name.
            EntityIconButton.AddAttribute("title", Owner.Metadata.GetTranslation(Sage.Captions.sCap_SSEntities, aEntityCode, true));

            // Create the description hyperlink
            Hyperlink DescriptionLink = new Hyperlink(aCaption, "#");
            // The caption link points to "#", so it only shows the caption and the tooltip.
            DescriptionLink.AddAttribute("class", "REBoxHeadText");
            // A tooltip is added only when a description exists; it is attribute-encoded so quotes
            // cannot end the attribute.
            if ((aDescription != null) && (aDescription != ""))
                DescriptionLink.AddAttribute("title", System.Web.HttpUtility.HtmlAttributeEncode(aDescription));

            // The colour goes both into the inline background and into the cell class names, so
            // colour "FF0000" produces classes such as REBoxHeadFF0000.
            return "<TR class=REBoxHead " + "style='BACKGROUND:#" + aColor + ";'>" +
                "<TD class=REBoxHeadLeft" + aColor + " width=15% height=30>" +
                    EntityIconButton.ToHtml() +
                "</TD>" +
                "<TD class=REBoxHead" + aColor + " width=70% height=30>" +
                    DescriptionLink.ToHtml() +
                "</TD>" +
                "<TD class=REBoxHeadRight" + aColor + " width=15% height=30>" +
                    MaintenanceButton.ToHtml() +
                "</TD>" +
            "</TR>";
        }

        /// <summary>
        /// Builds one body row that links to a related entity and uses the same column split as the
        /// header.
        /// </summary>
        private string GetRowHtml(string aCaption, string aEntityLink, string aNotes, string aHoverText)
        {
            string vCaption;
            if (aCaption == "")
            {
                // An empty caption becomes "_" so the link still has visible text to click.
                vCaption = "_";
            }
            else
            {
                vCaption = System.Web.HttpUtility.HtmlEncode(aCaption);
            }
            Hyperlink vLink = new Hyperlink(vCaption, aEntityLink);
            // With notes, the tooltip shows the hover text, a line break, then the notes; without
            // notes it shows the hover text alone.
            if ((aNotes != "") && (aNotes != null))
            {
                vLink.AddAttribute("title", System.Web.HttpUtility.HtmlAttributeEncode(aHoverText + "\n" + aNotes));
            }
            else
            {
                vLink.AddAttribute("title", System.Web.HttpUtility.HtmlAttributeEncode(aHoverText));
            }
            vLink.AddAttribute("class", "REBoxRowText");
            return "<TR class=REBoxRow>" +
                "<TD valign=top width=15% height=25>" +
                "</TD>" +
                "<TD width=70% height=25>" +
                 vLink.ToHtml() +
                "</TD>" +
                "<TD width=15% height=25>" +
                "</TD>" +
            "</TR>";
        }

        /// <summary>
        /// Chooses the view URL for an entity record based on the table's EntityKind and
        /// ViewAction.
        /// </summary>
        private string GetEntityUrl(TableInfo aTabInfo, int aEntityId)
        {
            // Get entity link url
            if ((aTabInfo.EntityKind == "asp") || ((aTabInfo.ViewAction == 0) && (aTabInfo.EntityKind == null)))
            {
                // Screen is asp
                string viewFileName = aTabInfo.ViewFileName;
                // With no view file set, the path is built from the table name, so table "Case"
                // gives "Case/CaseSummary.asp".
                if ((viewFileName == "") || (viewFileName == null))
                {
                    viewFileName = aTabInfo.Name + @"/" + aTabInfo.Name + "Summary.asp";
                }

                // An ASP screen is used when the kind is "asp", or when no kind is set and
                // ViewAction is 0.
                return Owner.UrlSetKeys(viewFileName, aTabInfo.IdField, aEntityId);
            }
            else if (aTabInfo.EntityKind == "dotnet")
            {
                // Screen is dotnet
                return Owner.UrlDotNet(aTabInfo.ViewFileName, aTabInfo.ViewMethod + "&" + aTabInfo.IdField + "=" + aEntityId);
            }
            else if (aTabInfo.EntityKind == "virtual")
            {
                // Screen is virtual
                return "";
            }
            else
            {
                // Screen is a standard action
                return Owner.UrlSetKeys(aTabInfo.ViewAction.ToString(), aTabInfo.Key, aEntityId);
            }
        }

        /// <summary>
        /// Returns the full box, or an empty string when the link has no data rows or none of the
        /// listed entities can be loaded.
        /// </summary>
        public string ToHtml()
        {
            QuerySelect vRecSet = Owner.GetQuery();
            RelationshipHelper.OpenBoxRelatedEntityDataQuery(Owner, EntityLinkId, Entity1Id, vRecSet);
            if (!vRecSet.Eof())
            {
                // Comma-separated target ids used to load all target entities in one call, such as
                // "12,15,40".
                StringBuilder        vEntityIdList   = new StringBuilder();
                // Maps each target id, as a string, to that row's notes. A repeated id makes Add
                // throw.
                System.Collections.Generic.Dictionary<string,string>
                                     vEntityNotes    = new System.Collections.Generic.Dictionary<string,string>();
                string               vEntity2        = null;
                string               vColor          = null;
                string               vCaption        = null;
                string               vDescription    = null;

                while (!vRecSet.Eof())
                {
                    // The first row alone supplies the target entity type, colour, caption and
                    // description, so all rows are treated as one link.
                    if (vEntityIdList.Length == 0)
                    {
                        vEntity2 = vRecSet.FieldValue(Common.FieldNames.REnL_Entity2);
                        vColor = vRecSet.FieldValue(Common.FieldNames.REnL_Color);
                        vCaption = Owner.Metadata.GetTranslation(Common.CaptFamilies.RelatedEntityLink, vRecSet.FieldValue(Common.FieldNames.REnL_Relationship));
                        vDescription = vRecSet.FieldValue(Common.FieldNames.REnL_Description);
                        vEntityIdList.Append(vRecSet.FieldValue(Common.FieldNames.REnD_Entity2Id));
                    }
                    else
                    {
                        vEntityIdList.Append("," + vRecSet.FieldValue(Common.FieldNames.REnD_Entity2Id));
                    }
                    vEntityNotes.Add(vRecSet.FieldValue(Common.FieldNames.REnD_Entity2Id), vRecSet.FieldValue(Common.FieldNames.REnD_Notes));
                    vRecSet.Next();
                }
                // Loads every listed target entity in one record set.
                Record vEntities = RelationshipHelper.GetEntityRecord(Owner, vEntity2, vEntityIdList.ToString());
                StringBuilder vEntityTable = new StringBuilder();
                TableInfo vEntityTabInfo = Owner.Metadata.GetTableInfo(vEntity2);

                if (vEntities.Eof())
                {
                    return vEntityTable.ToString();
                }

                while (!vEntities.Eof())
                {
                    // The header is written on the first entity only, while the builder is still
                    // empty.
                    if (vEntityTable.ToString() == "")
                    {
                        vEntityTable.Append("<TD valign=top>");
                        vEntityTable.Append(GetTableStart());

                        // The maintenance URL carries this box's link id and entity id, which
                        // RelationshipMaintenance reads from the query string.
                        vEntityTable.Append(
                            GetHeaderHtml(
                                vCaption,
                                vEntity2,
                                Common.ImageNames.MaintainRelationship,
                                Owner.UrlDotNet(Owner.ThisDotNetDll,
                                    Common.MethodNames.RunRelatedEntityRelationshipMaintenance + 
                                    "&" + Common.QueryFieldNames.EntityLinkId + "=" + EntityLinkId + 
                                    "&" + Common.QueryFieldNames.Entity1Id + "=" + Entity1Id),
                                vColor,
                                vDescription));
                    }

                    string      vEntityDescription = RelationshipHelper.GetEntityDescription(vEntity2, vEntities, Owner.Metadata);
                    string      vHoverDescription = RelationshipHelper.GetEntityHoverDescription(vEntity2, vEntities, Owner.Metadata);

                    // The entity's id field is read as a string to look up its notes. An id
                    // missing from the notes map makes the indexer throw. Each id is also
                    // converted to an int to build the URL.
                    vEntityTable.Append(
                        GetRowHtml(
                            vEntityDescription,
                            GetEntityUrl(vEntityTabInfo, Convert.ToInt32(vEntities.GetFieldAsString(vEntityTabInfo.IdField))),
                            vEntityNotes[vEntities.GetFieldAsString(vEntityTabInfo.IdField)].ToString(),
                            vHoverDescription));
                    vEntities.GoToNext();
                }
                // Closes the inner table, the shadowed cell and the outer table opened by
                // GetTableStart.
                return vEntityTable.ToString() + "</TABLE></TD></TABLE>";
            }
            else
            {
                return "";
            }
        }
    }
}
