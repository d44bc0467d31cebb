/*
 * Edits the notes of one relationship data row and shows its other details read-only. The
 * constructor reads the row through the list view and fills the type, relationship, related entity
 * and notes entries. It also points the page's keys at the Entity1 record. SaveChanges then writes
 * only the posted notes back to the row held in Ident, inside a transaction.
 */
using System;
using System.Web;

using FensaTec;
using FensaTec.WebObject;
using FensaTec.Data;
using FensaTec.HTML;
using FensaTec.Controls;
using FensaTec.Utils;

using RelatedEntities.Common;

namespace RelatedEntities
{
    namespace Relationship
    {

        class RelationshipEdit : DataPageEdit
        {
            /// <summary>
            /// Holds the data row id, copied here because the constructor resets Id to 0 at its
            /// end; SaveChanges relies on it.
            /// </summary>
            private int Ident;
            public RelationshipEdit()
                : base(TableNames.RelatedEntityData, FieldNames.REnD_RelatedEntityDataId, ScreenObjNames.RelatedEntityDataEntry2)
            {
                Ident = this.Id;
                // Both saving and cancelling go back to the relationship maintenance page.
                SaveMethod = MethodNames.RunRelatedEntityRelationshipMaintenance;
                CancelMethod = MethodNames.RunRelatedEntityRelationshipMaintenance;
                DeleteMethod = "";		// no delete button on edit datapage
                this.UseTabs = false;
                this.ShowValidationError = false;

                this.AddTabHead(this.Metadata.GetTranslation(Common.CaptFamilies.RelatedEntityRelationship, Common.Captions.RelationshipMaintenance));

				// The list view supplies the data row's fields and its link's fields (type, codes,
				// entity names), so one read fills every entry below.
				QuerySelect query = this.GetQuery();
				// find the data row

				query.SQLCommand = "SELECT * FROM " + ViewNames.ListRelatedEntityData + " WHERE " + FieldNames.REnD_RelatedEntityDataId + " = " + Ident.ToString (); query.ExecuteReader ();
				// The type comes from the link, so it is shown but cannot be changed.
				EntrySelect tListBox = this.EntryGroups[0].GetEntry(FieldNames.REnD_Type) as EntrySelect;
				tListBox.ReadOnly = true;
				tListBox.DefaultValue = query.FieldValue (FieldNames.REnL_Type);
                Entry item0 = new Entry(Common.FieldNames.REnD_Relationship);
                item0.NewLine = true;
                item0.ReadOnly = true;
                item0.Required = false;
				item0.Caption = this.Metadata.GetTranslation(Sage.Captions.sFam_ColNames, Common.FieldNames.REnD_RelatedEntityLinkId);
				// Shows the relationship caption followed by the reciprocal caption in brackets,
				// both translated from the link caption family.
				item0.DefaultValue = this.Metadata.GetTranslation(Common.CaptFamilies.RelatedEntityLink, query.FieldValue(Common.FieldNames.REnL_Relationship)) + " (" + this.Metadata.GetTranslation(Common.CaptFamilies.RelatedEntityLink, query.FieldValue(Common.FieldNames.REnL_Reciprocal)) + ")" ;
                this.EntryGroups[0].Add(item0);

				Entry item2 = new Entry(Common.FieldNames.REnD_Entity2) ; item2.NewLine = false ; item2.ReadOnly = true ; item2.Required = false ;
				item2.Caption = this.Metadata.GetTranslation(Sage.Captions.sCap_SSEntities, query.FieldValue(Common.FieldNames.REnL_Entity2)) + ":" ;
				TableInfo tInfo = Metadata.GetTableInfo(query.FieldValue(Common.FieldNames.REnL_Entity2));
				QuerySelect q2 = GetQuery ();
				// The displayed field is the SS_ViewFields translation for the Entity2 table. It
				// is read from that table's security view, on the row whose id field matches
				// Entity2Id.
				q2.SQLCommand = "SELECT " + Metadata.GetTranslation("SS_ViewFields", query.FieldValue(Common.FieldNames.REnL_Entity2))
                    + " FROM " + RelationshipHelper.GetSecurityViewNameForEntity(query.FieldValue(Common.FieldNames.REnL_Entity2), Metadata)
					+ " WHERE " + tInfo.IdField + " = " + query.FieldValue (Common.FieldNames.REnD_Entity2Id);
				q2.ExecuteReader ();
				item2.DefaultValue = q2.FieldValue (Metadata.GetTranslation("SS_ViewFields", query.FieldValue(Common.FieldNames.REnL_Entity2)));

				this.EntryGroups[0].Add(item2);

				// Notes is the only editable entry, limited to 200 characters and prefilled with
				// the stored text.
				Entry item3 = new Entry(Common.FieldNames.REnD_Notes) ; item3.Size = 60 ; item3.MaxLength = 200 ;
				item3.DefaultValue = query.FieldValue (Common.FieldNames.REnD_Notes);
				this.EntryGroups[0].Add(item3);

				TableInfo tInfo1 = Metadata.GetTableInfo (query.FieldValue(Common.FieldNames.REnL_Entity1));
				// Stores the Entity1 id under that table's key name and puts the key name itself
				// in slot 0.
				Keys[tInfo1.Key] = Convert.ToInt32(query.FieldValue (Common.FieldNames.REnD_Entity1Id));
				Keys[0] = tInfo1.Key;
				// reset the Id on the page (it was the id in the datarow we edited, which is not a member of the page record)
				Id = 0;
			}

			/// <summary>
			/// isNew is ignored: the row is always an existing one, found by the absolute value of
			/// Ident.
			/// </summary>
			public override bool SaveChanges(bool isNew)
			{
				bool retVal = false;
				Record rec;

				// Update RelatedEntityData

				Dispatch.StartTransaction();
				try
				{
					rec = FindRecord (this.EntityName, IdField + " = " + Convert.ToString (Math.Abs (Ident)));
					if (!rec.Eof ()) {
						// Only Notes is copied from the posted form; the other fields stay as
						// stored.
						rec.SetField (FieldNames.REnD_Notes, Dispatch.ContentField (FieldNames.REnD_Notes));
						rec.SaveChanges ();
						retVal = true;
					} else {
						// No catch follows, so this exception reaches the caller after the finally
						// block rolls back.
						throw (new Exception("RelationshipEdit.SaveChanges: cannot find record, id='" + Convert.ToString (Math.Abs (Ident)) + "'"));
					}
				}
				finally
				{
					if (retVal)
					{
						Dispatch.Commit();
					}
					else
					{
						Dispatch.Rollback();
					}
				}
				return retVal;
			}

			// no Delete button on this page

            public override void AddDeleteButton()
            {
            }

		}

	}
}
