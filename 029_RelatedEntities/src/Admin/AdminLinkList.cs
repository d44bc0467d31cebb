/*
 * Shows the admin list of entity links with its filter box and without tabs. The constructor
 * prepares the related-entities lookup family before the list is built. The New button leads to
 * the link-creation method in this assembly, and BuildContents turns errors into page text.
 */
using System;
using System.Web.UI.WebControls;

using FensaTec.Data;
using FensaTec.UI;
using FensaTec.Utils;
using FensaTec.WebObject;
using FensaTec.Blocks;
using FensaTec.Controls;
using FensaTec.HTML;

namespace RelatedEntities.Admin
{
    class AdminLinkList : FensaTec.WebObject.ListPage
    {
        #region AdminLinkList

        public AdminLinkList()
            : base(RelatedEntities.Common.TableNames.RelatedEntityLinks, RelatedEntities.Common.ScreenObjNames.RelatedEntityLinksList, RelatedEntities.Common.ScreenObjNames.RelatedEntityLinksFilterBox)
        {
            this.UseTabs = false;
            RelatedEntities.Common.Helper.InitRelatedEntititesLookupFamily(this);
        }

        #endregion

        #region AddNewButton

        /// <summary>
        /// Replaces the default new button with a URL button pointing at the link-creation method
        /// of this DLL.
        /// </summary>
        public override void AddNewButton()
        {
            string Style = "new.gif";
            string Text = "New";
            string NewUrl = this.UrlDotNet(this.ThisDotNetDll, Common.MethodNames.RunAdminRelatedEntityLinkNew);
            this.AddUrlButton(Text, Style, NewUrl);
        }

        #endregion

        #region BuildContents

        /// <summary>
        /// Any exception while building is shown as its message instead of propagating.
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
