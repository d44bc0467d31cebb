using System.Linq;
using System.Xml;
using Sage.Web.Services.DataObjects;
using Sage.Web.Services.Framework;
using Xunit;

namespace Sage.Web.Services.BusinessLogic.Tests
{
    public class EntityFactoryTests : ErpTestBase
    {
        [Fact]
        public void EveryEntityNameGivesItsEntityAndConfigurationAndFirstChanges()
        {
            EntityFactory factory = new EntityFactory();
            foreach (string name in factory.GetAllEntityNames().Concat(new[] { "customer", "supplier", "currency", "priceserviceentity" }))
            {
                Assert.NotNull(factory.Create(name));
            }
            Assert.Null(factory.Create("NoSuchEntity"));

            XmlNode configurations = factory.GetEntityConfigurations();
            XmlNode account = configurations.SelectSingleNode("Configuration[@Name='Account']/Entity");
            Assert.Equal("Account", account.Attributes["TargetEntity"].Value);
            Assert.True(configurations.ChildNodes.Count >= 10);

            foreach (string name in factory.GetAllEntityNames())
            {
                ERPDataList changes = factory.Create(name).GetChanges(new CyraliaApplication(), CyraliaDataWrapper.FIRSTTOKEN);
                Assert.NotNull(changes);
            }
        }
    }
}
