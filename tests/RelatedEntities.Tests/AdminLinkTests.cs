using System;
using Xunit;

namespace RelatedEntities.Tests
{
    /// <summary>The administrator's link types: list, create, view, edit and delete, run through ExecWebPage.</summary>
    public sealed class AdminLinkTests : IDisposable
    {
        readonly CrmFixture crm = new CrmFixture();

        public void Dispose() => crm.Dispose();
        const string NewLink = "HiddenMode=2&renl_type=parent&renl_entity1=Company&renl_entity2=Person&renl_relationship=Employer&renl_reciprocal=Employee";

        [Fact]
        public void ListShowsTheLinksTheFilterBoxSelects()
        {
            crm.AddLink("parent", "Company", "Person", "Employer", "Employee");
            crm.AddLink("sibling", "Company", "Company", "Partner", "Ally");

            string html = crm.Run("RunREALinkList", "", "renl_type=sibling");

            Assert.Contains(">Partner</a>", html);
            Assert.DoesNotContain("Employer", html);
            Assert.Contains("<option value=\"Company\">Company</option>", html);
        }

        [Fact]
        public void NewSavesTheLinkWithCaptionCodesAndRejectsDuplicates()
        {
            Assert.Contains("RunREALinkView", crm.Run("RunREALinkNew", "", NewLink));

            Assert.Equal("pare_comp_pers_Empl_Empl_rela_1", crm.Value("SELECT renl_relationship AS v FROM RelatedEntityLinks"));
            Assert.Equal("Employee", crm.Value("SELECT capt_us AS v FROM custom_captions WHERE capt_code = 'pare_comp_pers_Empl_Empl_reci_1'"));
            Assert.Equal(2, crm.Count("custom_captions WHERE capt_family = 'RelatedEntityLink'"));

            Assert.Contains("This link between the entities already exists.", crm.Run("RunREALinkNew", "", NewLink));
            Assert.Contains("The reciprocal name must differ", crm.Run("RunREALinkNew", "", NewLink.Replace("Employee", "Employer")));
            Assert.Equal(1, crm.Count("RelatedEntityLinks"));
        }

        [Fact]
        public void ViewShowsTheTranslatedNames()
        {
            long id = crm.AddLink("parent", "Company", "Person", "Employer", "Employee");

            string html = crm.Run("RunREALinkView", "renl_relatedentitylinkid=" + id);

            Assert.Contains("<span class=VIEWBOX>Employer</span>", html);
            Assert.Contains("RunREALinkEdit", html);
        }

        [Fact]
        public void EditRenamesTheCaptionsOfTheLink()
        {
            long id = crm.AddLink("parent", "Company", "Person", "Employer", "Employee");

            string html = crm.Run("RunREALinkEdit", "renl_relatedentitylinkid=" + id, "HiddenMode=2&_HIDDENrenl_relatedentitylinkid=" + id
                + "&_HIDDENrenl_type=parent&_HIDDENrenl_entity1=Company&_HIDDENrenl_entity2=Person&renl_relationship=Boss&renl_reciprocal=Staff");

            Assert.Contains("RunREALinkView", html);
            Assert.Equal("Boss", crm.Value("SELECT capt_us AS v FROM custom_captions WHERE capt_code = 'code_Employer'"));
            Assert.Equal("Staff", crm.Value("SELECT capt_us AS v FROM custom_captions WHERE capt_code = 'code_Employee'"));
        }

        [Fact]
        public void DeleteWarnsOfUseThenRemovesLinkRelationshipsAndCaptions()
        {
            long id = crm.AddLink("parent", "Company", "Person", "Employer", "Employee");
            crm.AddRelationship(id, 1, 1, "");

            Assert.Contains("There are 1 relationships using this link.", crm.Run("RunREALinkDelete", "renl_relatedentitylinkid=" + id));
            crm.Run("RunREALinkDelete", "renl_relatedentitylinkid=" + id, "HiddenMode=2");

            Assert.Equal(0, crm.Count("RelatedEntityLinks"));
            Assert.Equal(0, crm.Count("RelatedEntityData"));
            Assert.Equal(0, crm.Count("custom_captions WHERE capt_family = 'RelatedEntityLink'"));
        }
    }
}
