/*
 * Deletes a related-entity link from the admin screens. SaveChanges removes, in one transaction,
 * every data row that uses the link, then the link row, then the custom captions for its
 * relationship and reciprocal codes. BuildContents first warns how many live relationships still
 * use the link, then renders the standard delete page.
 */
using System;
using FensaTec;
using FensaTec.Controls;
using FensaTec.Data;
using FensaTec.HTML;
using FensaTec.Utils;
using FensaTec.UI;
using FensaTec.WebObject;

using RelatedEntities.Common;

namespace RelatedEntities
{
	namespace Admin
	{

		/// <summary>
		/// Copy and paste from DataPageDelete with change to BuildContents (added the red info).
		/// </summary>

		class AdminLinkDelete : DataPageDelete
		{
			public AdminLinkDelete()
				: base(Common.TableNames.RelatedEntityLinks, Common.FieldNames.REnL_RelatedEntityLinkId, Common.ScreenObjNames.RelatedEntityLinkEntry)
			{
				UseTabs = false;
				(this.EntryGroups[0] as ComplexBox).Title = this.Metadata.GetTranslation(Sage.Captions.sFam_GenCaptions, Common.Captions.RelatedEntityLink);
				// After a successful save the page moves to the link list, while Cancel returns to
				// the link's view page.
				DeleteMethod = RelatedEntities.Common.MethodNames.RunAdminRelatedEntityLinkDelete;
				CancelMethod = RelatedEntities.Common.MethodNames.RunAdminRelatedEntityLinkView;
				SaveMethod = RelatedEntities.Common.MethodNames.RunAdminRelatedEntityLinkList;
			}

			public override bool Validate()
			{
				return true;
			}

			public override bool SaveChanges()
			{
				bool retVal = false;

				Dispatch.StartTransaction();

				try
				{
					QuerySelect query = GetQuery();
					// Data rows are removed before their link, so no row is left pointing at a
					// deleted link.
					query.SQLCommand = "DELETE FROM " + TableNames.RelatedEntityData + " WHERE " + FieldNames.REnD_RelatedEntityLinkId + " = " + Convert.ToString(Id);
					query.ExecuteNonQuery();

					// The link row is read before it is deleted because its relationship and
					// reciprocal codes are needed afterwards to find its captions.
					Record rec = this.FindRecord(TableNames.RelatedEntityLinks, IdField + " = " + Convert.ToString(Id));
					String rel = rec.GetFieldAsString(FieldNames.REnL_Relationship);
					String rev = rec.GetFieldAsString(FieldNames.REnL_Reciprocal);

					query.SQLCommand = "DELETE FROM " + TableNames.RelatedEntityLinks + " WHERE " + IdField + " = " + Convert.ToString(Id);
					query.ExecuteNonQuery();

					// A null code becomes an empty string, and single quotes are doubled so the
					// code fits inside the SQL literal.
					query.SQLCommand = "DELETE FROM custom_captions WHERE capt_family = '" + Common.CaptFamilies.RelatedEntityLink + "' AND capt_code = '" + (rel ?? String.Empty).Replace("'", "''") + "'";
					query.ExecuteNonQuery();

					query.SQLCommand = "DELETE FROM custom_captions WHERE capt_family = '" + Common.CaptFamilies.RelatedEntityLink + "' AND capt_code = '" + (rev ?? String.Empty).Replace("'", "''") + "'";
					query.ExecuteNonQuery();

					retVal = true;
				}
				catch (Exception e)
				{
					// The error is shown on the page and retVal stays false, so the finally block
					// rolls back every delete above.
					AddError("Delete Page, save changes:" + e.Message);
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
					Dispatch.FreeLocks();
				}
				return retVal;
			}

			public override void BuildContents()
			{
			  try
			  {
				if (Mode != Sage.Mode.QBE)
				{
					QuerySelect query = GetQuery();
					// Only rows with rend_deleted unset are counted here, while SaveChanges
					// removes every data row for the link.
					query.SQLCommand = "SELECT COUNT(*) CNT FROM " + TableNames.RelatedEntityData + " WHERE " +
					FieldNames.REnD_RelatedEntityLinkId + " = " + Convert.ToString(Id) + " AND rend_deleted is NULL ";
					query.ExecuteReader();
					if (Convert.ToUInt32(query.FieldValue("CNT")) > 0)
					{
						// The count is formatted into the translated caption, which goes into the
						// body ahead of the base page contents.
						this.BodyContents.Append(String.Format(Metadata.GetTranslation(Sage.Captions.sFam_GenCaptions, Common.Captions.ThereAreXXRelationships), query.FieldValue("CNT")));
					}

				}

				base.BuildContents();
			  }
			  catch (Exception e)
			  {
				  AddContent(e.Message);
			  }
			}
	  }

	}
}
