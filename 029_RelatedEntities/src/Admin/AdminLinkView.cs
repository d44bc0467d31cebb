/*
 * Shows the admin entry screen for one related-entity link record: no tabs, a translated title,
 * edit and continue routed to the admin link edit and list methods, and a help button after the
 * base content.
 */
using System;
using System.Web;
using FensaTec.WebObject;
using FensaTec.Data;
using FensaTec.UI;
using FensaTec.Controls;
using RelatedEntities.Common;
using FensaTec.HTML;

namespace RelatedEntities.Admin
{
	internal class AdminLinkView : DataPage
	{
		public AdminLinkView() : 
			base(TableNames.RelatedEntityLinks, 
			FieldNames.REnL_RelatedEntityLinkId, 
			ScreenObjNames.RelatedEntityLinkEntry)
		{
			UseTabs = false;
			((ComplexBox)EntryGroups[0]).Title = 
				Metadata.GetTranslation(Sage.Captions.sFam_GenCaptions, Captions.RelatedEntityLink);
			EditMethod = MethodNames.RunAdminRelatedEntityLinkEdit;
			ContinueMethod = MethodNames.RunAdminRelatedEntityLinkList;
		}

		public override void BuildContents()
		{
			try
			{
				base.BuildContents();
				this.AddHelpButton("help.htm");
			}
			catch (Exception ex)
			{
				AddContent(ex.Message);
			}
		}
	}
}
