using System;
using Xunit;

namespace RelatedEntities.Tests
{
    /// <summary>The relationship tab of a record: boxes and lists, new relationships, maintenance and notes.</summary>
    public sealed class RelationshipTests : IDisposable
    {
        readonly CrmFixture crm = new CrmFixture();

        public void Dispose() => crm.Dispose();
        readonly long link;
        const string Acme = "Key0=1&Key1=1";

        public RelationshipTests()
        {
            link = crm.AddLink("parent", "Company", "Person", "Employer", "Employee");
        }

        [Fact]
        public void TabShowsRelatedRecordsAsBoxesOrAsLists()
        {
            crm.AddRelationship(link, 1, 1, "Since 2020");
            crm.AddRelationship(link, 1, 2, "");
            crm.Server.Execute("UPDATE RelatedEntityLinks SET renl_description = @p0", "Staff on the \"Acme\" payroll");

            string boxes = crm.Run("RunREList", Acme);
            Assert.Contains(">Employer</a>", boxes);
            Assert.Contains("title=\"Staff on the &quot;Acme&quot; payroll\"", boxes);
            Assert.Contains("Since 2020\" class=\"REBoxRowText\" >Smith</a>", boxes);
            Assert.Contains(">Jones</a>", boxes);

            string lists = crm.Run("RunREList", Acme + "&REListMode=list");
            Assert.Contains("2 People", lists);
            Assert.Contains(">Smith</a>", lists);
            // Ann shares Acme's id: her own relationships stay off Acme's tab.
            Assert.DoesNotContain("1 Company", lists);
        }

        [Fact]
        public void NewStoresTheRelationshipFromEitherEndAndRejectsDuplicates()
        {
            string form = "HiddenMode=2&rend_type=child&rend_relatedentitylinkid=" + link + "&rend_entity2id=2&rend_notes=Temp";
            Assert.Contains("RunREList", crm.Run("RunRENew", Acme + "&RelationshipType=child", form));
            Assert.Equal(1, crm.Count("RelatedEntityData WHERE rend_entity1id = 1 AND rend_entity2id = 2 AND rend_notes = 'Temp'"));
            Assert.Contains("RelationshipAlreadyExists", crm.Run("RunRENew", Acme + "&RelationshipType=child", form));

            // From Cid's record the link is offered reversed, under a negative id.
            string cid = "Key0=2&Key2=3&RelationshipType=parent";
            Assert.Contains("<option value=\"-" + link + "\">Employee</option>", crm.Run("RunRENew", cid));
            crm.Run("RunRENew", cid, "HiddenMode=2&rend_type=parent&rend_relatedentitylinkid=-" + link + "&rend_entity2id=2");
            Assert.Equal(1, crm.Count("RelatedEntityData WHERE rend_relatedentitylinkid = " + link + " AND rend_entity1id = 2 AND rend_entity2id = 3"));
        }

        [Fact]
        public void MaintenanceListsTheRelationshipsAndDeletesTheChosenOnes()
        {
            long ann = crm.AddRelationship(link, 1, 1, "");
            long bob = crm.AddRelationship(link, 1, 2, "");

            string html = crm.Run("RunREEdit", Acme + "&EntityLinkId=" + link + "&Entity1Id=1");
            Assert.Contains("name=\"_CKBXrend_deleted\" value=\"" + bob + "\"", html);

            crm.Run("RunREEdit", Acme + "&LISTrend_delete=" + bob);
            Assert.Equal(1, crm.Count("RelatedEntityData"));
            Assert.Equal(1, crm.Count("RelatedEntityData WHERE rend_relatedentitydataid = " + ann));
        }

        [Fact]
        public void EditChangesTheNotesOfARelationship()
        {
            long id = crm.AddRelationship(link, 1, 1, "Since 2020");
            string query = Acme + "&rend_relatedentitydataid=" + id;

            Assert.Contains("value=\"Since 2020\"", crm.Run("RunREEdit2", query));
            crm.Run("RunREEdit2", query, "HiddenMode=2&rend_notes=Since+2019");

            Assert.Equal("Since 2019", crm.Value("SELECT rend_notes AS v FROM RelatedEntityData"));
        }
    }
}
