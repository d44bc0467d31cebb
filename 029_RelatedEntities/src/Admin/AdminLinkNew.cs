/*
 * Edit page variant used to create links. It passes aNew true, so the base constructor neither
 * locks fields nor loads codes. Cancel returns to the list rather than the view, no delete button
 * or delete target is offered, and saving always takes the insert path.
 */
using FensaTec.Data;
using FensaTec.UI;
using FensaTec.Utils;
using FensaTec.WebObject;
using FensaTec.Blocks;
using FensaTec.Controls;
using FensaTec.HTML;

namespace RelatedEntities.Admin
{
    class AdminLinkNew : AdminLinkEdit
    {
        #region AdminLinkNew

        public AdminLinkNew()
            : base(RelatedEntities.Common.TableNames.RelatedEntityLinks, RelatedEntities.Common.FieldNames.REnL_RelatedEntityLinkId, RelatedEntities.Common.ScreenObjNames.RelatedEntityLinkEntry, true)
        {
            this.UseTabs = false;
            SaveMethod = RelatedEntities.Common.MethodNames.RunAdminRelatedEntityLinkView;
            CancelMethod = RelatedEntities.Common.MethodNames.RunAdminRelatedEntityLinkList;
            DeleteMethod = "";
        }

        #endregion

        #region AddDeleteButton

        public override void AddDeleteButton()
        {
        }

        #endregion

        #region SaveChanges

        /// <summary>
        /// Forces the insert path even when called with false.
        /// </summary>
        public override bool SaveChanges(bool isNew)
        {
            return base.SaveChanges(true);
        }

        #endregion
    }
}
