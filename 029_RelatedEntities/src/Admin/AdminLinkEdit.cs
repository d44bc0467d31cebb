/*
 * Runs the admin screen that edits a link type between two entities. It is also the base for the
 * screen that creates one. The constructor sets up the entry group and, for an existing link,
 * loads the caption codes it stores. Validate rejects identical or duplicate names, and
 * SaveChanges writes the link row. The link row keeps generated caption codes in its relationship
 * and reciprocal columns. The names the user types go into custom_captions and into
 * tfRelatedEntityLink under those codes. SaveChanges compares codes captured in the constructor
 * against regenerated ones, so the constructor's lookup must have run before a save.
 */
using System;
using System.Data;
using System.Web;
using System.Web.UI.WebControls;

using FensaTec.UI;
using FensaTec.HTML;
using FensaTec.Data;
using FensaTec.Controls;
using FensaTec.Utils;
using FensaTec.WebObject;
using FensaTec.Blocks;

namespace RelatedEntities.Admin
{
    class AdminLinkEdit : FensaTec.WebObject.DataPageEdit
    {
        //share between LinkEdit and LinkNew
        #region AdminLinkEdit

        private string RelationshipCaptCode;
        /// <summary>
        /// Caption codes held by the link row when the page was built, empty for a new link;
        /// SaveChanges compares them with regenerated codes and uses them to find the
        /// custom_captions rows to update.
        /// </summary>
        private string ReciprocalCaptCode;

        /// <summary>
        /// Set from the constructor's aNew; SaveChanges chooses between updating and inserting
        /// captions by this flag, not by its own aIsNew argument.
        /// </summary>
        protected bool New = false;
        /// <summary>
        /// Caption family for related-entity links; SaveChanges removes old codes from it and adds
        /// each code and typed name it writes to custom_captions.
        /// </summary>
        private TranslationFamily tfRelatedEntityLink;

        /// <summary>
        /// For editing, the type and both entities are locked and the stored codes are loaded; in
        /// both modes the color entry is replaced and the page's target methods are set.
        /// </summary>
        public AdminLinkEdit(string aEntityName, string aIdField, string aScreenName, bool aNew):base(aEntityName, aIdField, aScreenName)
        {
            New = aNew;
            this.ShowValidationError = false;
            this.UseTabs = false;

            tfRelatedEntityLink = new TranslationFamily(Common.CaptFamilies.RelatedEntityLink);

            ((ComplexBox)EntryGroups[0]).Title = this.Metadata.GetTranslation(Sage.Captions.sFam_GenCaptions, Common.Captions.RelatedEntityLink);

            //Type, Entity1 and Entity2 are read-only
            Entry ent;
            // An existing link may not change its type or entities, and its current caption codes
            // are read from the row whose id is Id so that SaveChanges can tell whether they
            // changed.
            if (!aNew)
            {
                ent = EntryGroups[0].GetEntry(Common.FieldNames.REnL_Type);
                ent.ReadOnly = true;
                ent = EntryGroups[0].GetEntry(Common.FieldNames.REnL_Entity1);
                ent.ReadOnly = true;
                ent = EntryGroups[0].GetEntry(Common.FieldNames.REnL_Entity2);
                ent.ReadOnly = true;
                Record rec = FindRecord(Common.TableNames.RelatedEntityLinks, Common.FieldNames.REnL_RelatedEntityLinkId + "=" + Id);
                RelationshipCaptCode = rec.GetFieldAsString(Common.FieldNames.REnL_Relationship);
                ReciprocalCaptCode = rec.GetFieldAsString(Common.FieldNames.REnL_Reciprocal);
            }
            else
            {
                // A new link has no captions yet; empty codes make InsertOrUpdateTranslation
                // insert rows instead of looking one up.
                RelationshipCaptCode = "";
                ReciprocalCaptCode = "";
            }

            // The plain color select is swapped for a custom entry hosting an EntrySelectColor
            // over the same field and lookup family, keeping the original change script; the old
            // entry is removed before the new one is added so the field appears once in the group.
            EntrySelect eColor = (EntrySelect)this.EntryGroups[0].GetEntry(Common.FieldNames.REnL_Color);
            EntrySelectColor eSelectColor = new EntrySelectColor(this, Common.FieldNames.REnL_Color, eColor.LookupFamily);
            EntryCustom eCustom = new EntryCustom(Common.FieldNames.REnL_Color, eSelectColor);
            eCustom.OnChangeScript = eColor.OnChangeScript;
            eCustom.NewLine = true;
            EntryGroups[0].Remove(eColor);
            EntryGroups[0].Add(eCustom);


            // Save and cancel both return to the link view; AdminLinkNew sets its own targets
            // after this constructor runs.
            this.CancelMethod = Common.MethodNames.RunAdminRelatedEntityLinkView;
            this.SaveMethod = Common.MethodNames.RunAdminRelatedEntityLinkView;
            this.DeleteMethod = Common.MethodNames.RunAdminRelatedEntityLinkDelete;
        }

        /// <summary>
        /// Parameterless form used for editing: it binds the link table, id field and entry screen
        /// with aNew false.
        /// </summary>
        public AdminLinkEdit()
            : this(Common.TableNames.RelatedEntityLinks, Common.FieldNames.REnL_RelatedEntityLinkId, Common.ScreenObjNames.RelatedEntityLinkEntry, false)
        {
        }

        #endregion

        //share between AdminLinkEdit and AdminLinkNew
        #region GetContentFieldValue

        protected string GetContentFieldValue(string FieldName)
        {
            // Returns the posted value of FieldName or, when that is null, the value posted under
            // the same name with a _HIDDEN prefix; if neither was posted the result is null.
            string value = Dispatch.ContentField(FieldName);
            if (value == null)
                value = Dispatch.ContentField("_HIDDEN" + FieldName);
            return value;
        }

        #endregion

        /// <summary>
        /// Doubles each single quote so a value can sit inside a single-quoted SQL literal, e.g.
        /// a'b becomes a''b; null passes through unchanged.
        /// </summary>
        private static string SqlEscape(string aValue)
        {
            return aValue == null ? null : aValue.Replace("'", "''");
        }

        /// <summary>
        /// Substring that shortens aCount to fit the string: "parent", 0, 4 gives "pare", while
        /// "ab", 0, 4 drops the count to 2 and gives "ab". aString must not be null and aStart must
        /// not exceed its length, since Substring then throws.
        /// </summary>
        public string GetSubstringSafe(string aString, int aStart, int aCount)
        {
            int count = aCount;
            if (aStart + aCount > aString.Length)
                count = aString.Length - aStart;
            return aString.Substring(aStart, count);
        }

        #region GetLinkTranslationCode

        /// <summary>
        /// Builds a caption code from the first four characters of the type, relationship and
        /// reciprocal, the table prefixes of both entities, a rela or reci suffix and the record
        /// id. Type child, prefixes comp and pers, relationship Employer, reciprocal Staff and id
        /// 42 give chil_comp_pers_Empl_Staf_rela_42. The record needs a RecordId, which is why
        /// SaveChanges saves a new link before calling this.
        /// </summary>
        private string GetLinkTranslationCode(string aFieldName, Record aLinkRecord)
        {
            //Generates a translation code for the relationship or the reciprocal of the relationship
            string suffix;
            // Any field name other than the reciprocal field yields the relationship suffix.
            if (aFieldName == Common.FieldNames.REnL_Reciprocal)
                suffix = "reci";
            else
                suffix = "rela";

            string prefix1 = this.Metadata.GetTableInfo((string)aLinkRecord.GetFieldAsString(Common.FieldNames.REnL_Entity1)).Prefix;
            string prefix2 = this.Metadata.GetTableInfo((string)aLinkRecord.GetFieldAsString(Common.FieldNames.REnL_Entity2)).Prefix;

            return GetSubstringSafe((string)aLinkRecord.GetFieldAsString(Common.FieldNames.REnL_Type), 0, 4) + "_" + prefix1 + "_" + prefix2 + "_" + GetSubstringSafe((string)aLinkRecord.GetFieldAsString(Common.FieldNames.REnL_Relationship), 0, 4) + "_" + GetSubstringSafe((string)aLinkRecord.GetFieldAsString(Common.FieldNames.REnL_Reciprocal), 0, 4) + "_" + suffix + "_" + aLinkRecord.RecordId;
        }

        #endregion

        #region InsertOrUpdateTranslation

        /// <summary>
        /// Writes one caption value into the capt_ column named after aLanguage. When aOldCaptCode
        /// is non-empty and a row with that code and family exists, the row is renamed to aCaptCode
        /// and that column overwritten. Otherwise a new row is inserted, so an old code with no
        /// matching row also leads to an insert.
        /// </summary>
        private void InsertOrUpdateTranslation(string aCaptCode, string aCaptFamily, string aCaptValue, string aOldCaptCode, string  aLanguage)
        {
            Record rec = null;
            if (aOldCaptCode != "")
                rec = FindRecord("custom_captions", "capt_code='" + SqlEscape(aOldCaptCode) + "' AND capt_family='" + SqlEscape(aCaptFamily) + "'");
            // Checking the old code first keeps rec from being used when it was never fetched.
            if (aOldCaptCode != "" && !rec.Eof())
            {
                //update translation
                rec.SetField("capt_code", aCaptCode);
                rec.SetField("capt_" + aLanguage, aCaptValue);
                rec.SaveChanges();
            }
            else
            {
                //insert translation
                rec = new Record("custom_captions");
                rec.SetField("capt_code", aCaptCode);
                rec.SetField("capt_family", aCaptFamily);
                rec.SetField("capt_" + aLanguage, aCaptValue);
                rec.SaveChanges();
            }
        }

        #endregion

        #region RelatedEntityLinkIsUsedInRelationship

        /// <summary>
        /// True only when data rows already reference this link by the page's Id and the posted
        /// relationship or reciprocal name differs, ignoring case, from the current translation of
        /// the stored code; with no referencing rows it is false whatever changed.
        /// </summary>
        private bool RelatedEntityLinkIsUsedInRelationship()
        {
            //this link is only used when a relationship already exists which is using this RelatedEntityLink
            Record rec = FindRecord(Common.TableNames.RelatedEntityData, Common.FieldNames.REnD_RelatedEntityLinkId +"=" + Id);
            if (!rec.Eof())
            {
                //check if link properties (relationship name, reciprocal name) have changed
                if (this.GetContentFieldValue(Common.FieldNames.REnL_Relationship).ToLower() != this.Metadata.GetTranslation(Common.CaptFamilies.RelatedEntityLink, RelationshipCaptCode).ToLower())
                    return true;
                if (this.GetContentFieldValue(Common.FieldNames.REnL_Reciprocal).ToLower() != this.Metadata.GetTranslation(Common.CaptFamilies.RelatedEntityLink, ReciprocalCaptCode).ToLower())
                    return true;
                return false;
            }
            else
                return false;
        }

        #endregion

        #region RelatedEntityLinkAlreadyExists

        /// <summary>
        /// Looks for another non-deleted link between the same two entities whose translated names
        /// match the posted ones, ignoring case. The first pass checks the same direction and type
        /// with equal names, and the second checks reversed entities with swapped names. For a
        /// child or parent type, a third pass checks the reversed link of the opposite type. Every
        /// query excludes the posted id so a link never matches itself.
        /// </summary>
        private bool RelatedEntityLinkAlreadyExists()
        {
            // This local shadows the page's Id; a missing or non-numeric posted id leaves it 0,
            // and the queries then exclude id 0.
            int Id = 0;
            Int32.TryParse(this.GetContentFieldValue(Common.FieldNames.REnL_RelatedEntityLinkId), out Id);

            QuerySelect q = this.GetQuery();

            //search for a provider/catalog-relationship that links these entities with exactly the same names
            q.SQLCommand = "SELECT " + Common.FieldNames.REnL_Relationship + ", " + Common.FieldNames.REnL_Reciprocal
                + " FROM " + Common.TableNames.RelatedEntityLinks
                + " WHERE " + Common.FieldNames.REnL_Entity1 + "='" + SqlEscape(this.GetContentFieldValue(Common.FieldNames.REnL_Entity1)) + "'"
                + " AND " + Common.FieldNames.REnL_Entity2 + "='" + SqlEscape(this.GetContentFieldValue(Common.FieldNames.REnL_Entity2)) + "'"
                    + " AND " + Common.FieldNames.REnL_Type + "='" + SqlEscape(this.GetContentFieldValue(Common.FieldNames.REnL_Type)) + "'"
                    + " AND " + Common.FieldNames.REnL_RelatedEntityLinkId + " <> " + Id.ToString()
                    //link may not be deleted
                    + " AND renl_deleted is null ";

            // Rows are compared one at a time because names are stored as caption codes and must
            // be translated before they can be set against the posted text.
            q.ExecuteReader();
            while (!q.Eof())
            {
                if (this.Metadata.GetTranslation(Common.CaptFamilies.RelatedEntityLink, (string)q.FieldValue(Common.FieldNames.REnL_Relationship)).ToLower() == this.GetContentFieldValue(Common.FieldNames.REnL_Relationship).ToLower()
                    && this.Metadata.GetTranslation(Common.CaptFamilies.RelatedEntityLink, (string)q.FieldValue(Common.FieldNames.REnL_Reciprocal)).ToLower() == this.GetContentFieldValue(Common.FieldNames.REnL_Reciprocal).ToLower())
                    return true;
                else
                    q.Next();
            }

            //search for a provider/catalog-relationship that links these entities with exactly the same names swapped one to one
            q = this.GetQuery();
            // Both type conditions must hold, so this pass finds rows only when the posted type is
            // sibling; a sibling link A to B named Partner/Supplier matches an existing B to A
            // link named Supplier/Partner.
            q.SQLCommand = "SELECT " + Common.FieldNames.REnL_Relationship + ", " + Common.FieldNames.REnL_Reciprocal
                + " FROM " + Common.TableNames.RelatedEntityLinks
                + " WHERE " + Common.FieldNames.REnL_Entity1 + "='" + SqlEscape(this.GetContentFieldValue(Common.FieldNames.REnL_Entity2)) + "'"
                + " AND " + Common.FieldNames.REnL_Entity2 + "='" + SqlEscape(this.GetContentFieldValue(Common.FieldNames.REnL_Entity1)) + "'"
                    + " AND " + Common.FieldNames.REnL_Type + "='" + SqlEscape(this.GetContentFieldValue(Common.FieldNames.REnL_Type)) + "'"
                    + " AND " + Common.FieldNames.REnL_Type + "='sibling'"
                    + " AND " + Common.FieldNames.REnL_RelatedEntityLinkId + " <> " + Id.ToString()
                    //link may not be deleted
                    + " AND renl_deleted is null ";
            q.ExecuteReader();
            while (!q.Eof())
            {
                if (this.Metadata.GetTranslation(Common.CaptFamilies.RelatedEntityLink, (string)q.FieldValue(Common.FieldNames.REnL_Relationship)).ToLower() == this.GetContentFieldValue(Common.FieldNames.REnL_Reciprocal).ToLower()
                    && this.Metadata.GetTranslation(Common.CaptFamilies.RelatedEntityLink, (string)q.FieldValue(Common.FieldNames.REnL_Reciprocal)).ToLower() == this.GetContentFieldValue(Common.FieldNames.REnL_Relationship).ToLower())
                    return true;
                else
                    q.Next();
            }

            // A child link from A to B also counts as a duplicate of a parent link from B to A
            // whose relationship equals the posted reciprocal and whose reciprocal equals the
            // posted relationship.
            if (this.GetContentFieldValue(Common.FieldNames.REnL_Type).ToLower() == "child")
            {
                //search for a provider/catalog-relationship that links these entities with exactly the same names child to parent
                q = this.GetQuery();
                q.SQLCommand = "SELECT " + Common.FieldNames.REnL_Relationship + ", " + Common.FieldNames.REnL_Reciprocal
                    + " FROM " + Common.TableNames.RelatedEntityLinks
                    + " WHERE " + Common.FieldNames.REnL_Entity1 + "='" + SqlEscape(this.GetContentFieldValue(Common.FieldNames.REnL_Entity2)) + "'"
                    + " AND " + Common.FieldNames.REnL_Entity2 + "='" + SqlEscape(this.GetContentFieldValue(Common.FieldNames.REnL_Entity1)) + "'"
                        + " AND " + Common.FieldNames.REnL_Type + "='parent'"
                        + " AND " + Common.FieldNames.REnL_RelatedEntityLinkId + " <> " + Id.ToString()
                        //link may not be deleted
                        + " AND renl_deleted is null ";
                q.ExecuteReader();
                while (!q.Eof())
                {
                    if (this.Metadata.GetTranslation(Common.CaptFamilies.RelatedEntityLink, (string)q.FieldValue(Common.FieldNames.REnL_Relationship)).ToLower() == this.GetContentFieldValue(Common.FieldNames.REnL_Reciprocal).ToLower()
                        && this.Metadata.GetTranslation(Common.CaptFamilies.RelatedEntityLink, (string)q.FieldValue(Common.FieldNames.REnL_Reciprocal)).ToLower() == this.GetContentFieldValue(Common.FieldNames.REnL_Relationship).ToLower())
                        return true;
                    else
                        q.Next();
                }
            }
            else if (this.GetContentFieldValue(Common.FieldNames.REnL_Type).ToLower() == "parent")
            {
                //search for a provider/catalog-relationship that links these entities with exactly the same names parent to child
                q = this.GetQuery();
                // For a parent link, the reversed child link is matched with the names in the same
                // order rather than swapped as in the child case.
                q.SQLCommand = "SELECT " + Common.FieldNames.REnL_Relationship + ", " + Common.FieldNames.REnL_Reciprocal
                    + " FROM " + Common.TableNames.RelatedEntityLinks
                    + " WHERE " + Common.FieldNames.REnL_Entity1 + "='" + SqlEscape(this.GetContentFieldValue(Common.FieldNames.REnL_Entity2)) + "'"
                    + " AND " + Common.FieldNames.REnL_Entity2 + "='" + SqlEscape(this.GetContentFieldValue(Common.FieldNames.REnL_Entity1)) + "'"
                        + " AND " + Common.FieldNames.REnL_Type + "='child'"
                        + " AND " + Common.FieldNames.REnL_RelatedEntityLinkId + " <> " + Id.ToString()
                        //link may not be deleted
                        + " AND renl_deleted is null ";
                q.ExecuteReader();
                while (!q.Eof())
                {
                    if (this.Metadata.GetTranslation(Common.CaptFamilies.RelatedEntityLink, (string)q.FieldValue(Common.FieldNames.REnL_Relationship)).ToLower() == this.GetContentFieldValue(Common.FieldNames.REnL_Relationship).ToLower()
                        && this.Metadata.GetTranslation(Common.CaptFamilies.RelatedEntityLink, (string)q.FieldValue(Common.FieldNames.REnL_Reciprocal)).ToLower() == this.GetContentFieldValue(Common.FieldNames.REnL_Reciprocal).ToLower())
                        return true;
                    else
                        q.Next();
                }
            }
            // None of the passes found a match.
            return false;
        }

        #endregion

        #region Validate

        /// <summary>
        /// Checks run in order and stop at the first failure, each adding one error. Base
        /// validation comes first, then the two names must differ ignoring case (Owner and owner
        /// are rejected), then no equivalent link may exist. The database queries run only after
        /// the cheaper checks pass.
        /// </summary>
        public override bool Validate()
        {
            if (!base.Validate())
            {
                this.AddError(Sage.Captions.sCap_ErrorValidation);
                return false;
            }

            //relationship and reciprocal name must differ
            if ((this.GetContentFieldValue(Common.FieldNames.REnL_Relationship)).ToLower().CompareTo((this.GetContentFieldValue(Common.FieldNames.REnL_Reciprocal)).ToLower()) == 0)
            {
                this.AddError(this.Metadata.GetTranslation(Sage.Captions.sFam_Errors, Common.Captions.ReciprocalNameMustBeDifferentToRelationshipName));
                return false;
            }
            //check for duplicate links between entities
            if (this.RelatedEntityLinkAlreadyExists())
            {
                //inform the user that the link does already exist
                this.AddError(this.Metadata.GetTranslation(Sage.Captions.sFam_Errors, Common.Captions.RelatedEntityLinkAlreadyExists));
                return false;
            }
            return true;
        }

        #endregion

        #region SaveChanges

        /// <summary>
        /// Saves the link inside a transaction: the row is filled from the form, its name columns
        /// are set to caption codes, and the typed names are written as captions. The save counts
        /// as successful only if Id is positive at the end. Otherwise, including when an exception
        /// escapes, the finally block rolls back; locks are freed in every case.
        /// </summary>
        public override bool SaveChanges(bool aIsNew)
        {
            Record RecordEdit;

            bool saveSuccessful = false;

            string relationship = "";
            string reciprocal = "";

            Dispatch.StartTransaction();

            try
            {
                // A new link starts as an empty entity; an existing one is reloaded and its stored
                // codes are kept before the form overwrites them.
                if (aIsNew)
                    RecordEdit = new Entity(this.EntityName);
                else
                {
                    RecordEdit = this.FindRecord(base.EntityName, base.IdField + " = " + Convert.ToString(base.Id));
                    relationship = RecordEdit.GetFieldAsString(Common.FieldNames.REnL_Relationship);
                    reciprocal = RecordEdit.GetFieldAsString(Common.FieldNames.REnL_Reciprocal);
                }
                // Filling from the form puts the typed names into the relationship and reciprocal
                // columns; the steps below put codes back in their place.
                this.EntryGroups_FillRecordFromContent(RecordEdit);

                //save changes
                if (aIsNew)
                {
                    // A new row is saved once to obtain the RecordId that the code generator
                    // needs, then saved again with the generated codes; Id takes the new id so the
                    // success test sees it.
                    RecordEdit.SaveChanges();
                    Id = RecordEdit.RecordId;

                    relationship = this.GetLinkTranslationCode(Common.FieldNames.REnL_Relationship, RecordEdit);
                    reciprocal = this.GetLinkTranslationCode(Common.FieldNames.REnL_Reciprocal, RecordEdit);
                    RecordEdit.SetField(Common.FieldNames.REnL_Relationship,relationship);
                    RecordEdit.SetField(Common.FieldNames.REnL_Reciprocal, reciprocal);
                    RecordEdit.SaveChanges();
                }
                else
                {
                    // For an existing link the codes read before the fill are written back, so the
                    // columns keep their codes and the typed names go only to the captions.
                    RecordEdit.SetField(Common.FieldNames.REnL_Relationship, relationship);
                    RecordEdit.SetField(Common.FieldNames.REnL_Reciprocal, reciprocal);
                    RecordEdit.SaveChanges();
                }

                // Uses the flag from the constructor, not aIsNew.
                if (!New)
                {
                    // The code is regenerated from the saved row and compared with the code loaded
                    // at construction. Only on a difference is the caption row for the old code
                    // updated under the code stored in the row, and the family entry replaced.
                    if (RelationshipCaptCode != GetLinkTranslationCode(Common.FieldNames.REnL_Relationship, RecordEdit))
                    {
                        InsertOrUpdateTranslation(RecordEdit.GetFieldAsString(Common.FieldNames.REnL_Relationship), Common.CaptFamilies.RelatedEntityLink, this.GetContentFieldValue(Common.FieldNames.REnL_Relationship), RelationshipCaptCode, this.CurrentUser.UserLanguage);
                        tfRelatedEntityLink.Remove(RelationshipCaptCode);
                        tfRelatedEntityLink.Add(RecordEdit.GetFieldAsString(Common.FieldNames.REnL_Relationship), this.GetContentFieldValue(Common.FieldNames.REnL_Relationship));
                    }
                    if (ReciprocalCaptCode != GetLinkTranslationCode(Common.FieldNames.REnL_Reciprocal, RecordEdit))
                    {
                        InsertOrUpdateTranslation(RecordEdit.GetFieldAsString(Common.FieldNames.REnL_Reciprocal), Common.CaptFamilies.RelatedEntityLink, this.GetContentFieldValue(Common.FieldNames.REnL_Reciprocal), ReciprocalCaptCode, this.CurrentUser.UserLanguage);
                        tfRelatedEntityLink.Remove(ReciprocalCaptCode);
                        tfRelatedEntityLink.Add(RecordEdit.GetFieldAsString(Common.FieldNames.REnL_Reciprocal), this.GetContentFieldValue(Common.FieldNames.REnL_Reciprocal));
                    }
                }
                else
                {
                    // A new link gets fresh caption rows for both codes; the empty old code forces
                    // an insert.
                    InsertOrUpdateTranslation(RecordEdit.GetFieldAsString(Common.FieldNames.REnL_Relationship), Common.CaptFamilies.RelatedEntityLink, this.GetContentFieldValue(Common.FieldNames.REnL_Relationship), "", this.CurrentUser.UserLanguage);
                    tfRelatedEntityLink.Add(RecordEdit.GetFieldAsString(Common.FieldNames.REnL_Relationship), this.GetContentFieldValue(Common.FieldNames.REnL_Relationship));

                    InsertOrUpdateTranslation(RecordEdit.GetFieldAsString(Common.FieldNames.REnL_Reciprocal), Common.CaptFamilies.RelatedEntityLink, this.GetContentFieldValue(Common.FieldNames.REnL_Reciprocal), "", this.CurrentUser.UserLanguage);
                    tfRelatedEntityLink.Add(RecordEdit.GetFieldAsString(Common.FieldNames.REnL_Reciprocal), this.GetContentFieldValue(Common.FieldNames.REnL_Reciprocal));
                }

                // Id must be positive for the save to count; otherwise the transaction is rolled
                // back.
                saveSuccessful = (Id > 0);
            }
            finally
            {
                if (saveSuccessful)
                    Dispatch.Commit();
                else
                    Dispatch.Rollback();
                // Keeps the outcome on the page as well as returning it.
                _saveSuccessful = saveSuccessful;
                RecordEdit = null;
                Dispatch.FreeLocks();
            }
            return saveSuccessful;
        }

        #endregion

        #region BuildContents

        /// <summary>
        /// Builds the standard edit page and adds a help button; any exception is shown as its
        /// message in the page content instead of propagating.
        /// </summary>
        public override void BuildContents()
        {
            try
            {
                base.BuildContents();
                this.AddHelpButton("help.htm");
            }
            catch (Exception ex)
            {
                this.AddContent(ex.Message);
            }
        }

        #endregion

       
    }
}
