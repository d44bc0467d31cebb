using System;
using System.IO;
using System.Linq;
using System.Xml;
using Mono.Data.Sqlite;
using Sage.Accounting;
using Sage.Accounting.PriceBook;
using Sage.Accounting.SalesLedger;
using Sage.Accounting.SystemManager;
using Sage.Accounting.TradeLedger;
using Sage.ObjectStore;
using Sage.Web.Services.DataObjects;
using Sage.Web.Services.OrderProcessing.OrderCreation;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace GalleLix.Tests
{
    /// <summary>A new ERP store with the company "Demo" and three customer accounts, and FensaTecIntegration as each service creates it.</summary>
    public abstract class ErpStore : IDisposable
    {
        private readonly string _database = Path.Combine(Path.GetTempPath(), "galleLix-" + Guid.NewGuid().ToString("N") + ".sqlite");
        protected readonly FensaTecIntegration _integration = new FensaTecIntegration(AppDomain.CurrentDomain.BaseDirectory);
        protected readonly CheckHeader _header = new CheckHeader();

        protected ErpStore()
        {
            ObjectStoreDatabase.Path = _database;
            new Company { Name = "Demo" }.Update();
            SeedCustomerAccounts();
        }

        public void Dispose()
        {
            SqliteConnection.ClearAllPools();
            File.Delete(_database);
        }

        /// <summary>The customer accounts as the customer data view reads them: ABB001, BRO001 (on hold) and CRA001.</summary>
        internal static void SeedCustomerAccounts()
        {
            Run("CREATE TABLE SLCustomerAccount (SLCustomerAccountID INTEGER PRIMARY KEY, OpLock BLOB, CustomerAccountNumber TEXT, CustomerAccountName TEXT, CustomerAccountShortName TEXT," +
                " AccountBalance NUMERIC, CreditLimit NUMERIC, DefaultNominalAccountNumber TEXT, DefaultNominalCostCentre TEXT, DefaultNominalDepartment TEXT," +
                " AccountIsOnHold INTEGER, AccountOpened DATETIME, DateOfLastTransaction DATETIME, ValueOfCurrentOrdersInSOP NUMERIC);" +
                "INSERT INTO SLCustomerAccount VALUES (1, NULL, 'ABB001', 'Abbey Ltd', 'ABBEY', 100, 500, '1100', '', '', 0, '2020-01-02 00:00:00', NULL, 0);" +
                "INSERT INTO SLCustomerAccount VALUES (2, NULL, 'BRO001', 'Brown plc', 'BROWN', 900, 1000, '1100', '', '', 1, '2021-03-04 00:00:00', NULL, 25);" +
                "INSERT INTO SLCustomerAccount VALUES (3, NULL, 'CRA001', 'Crane & Co', 'CRANE', 50, 100, '1100', '', '', 0, '2022-05-06 00:00:00', NULL, 0);");
        }

        /// <summary>The results of the last transaction: the entity's own and those of its parts.</summary>
        protected TransactionResult[] _results;

        /// <summary>One transaction of the entity as the CRM sends it; the result of the entity itself.</summary>
        protected TransactionResult Execute(string entity, string xml)
        {
            XmlDocument document = new XmlDocument();
            document.LoadXml(xml);
            _results = _integration.ExecuteTransactions(entity, new[] { new Transaction { Instance = document.DocumentElement } }, _header);
            return _results.Single(r => r.EntityName == entity);
        }

        private static void Run(string sql)
        {
            using (SqliteConnection connection = ObjectStoreDatabase.Open())
            using (SqliteCommand command = new SqliteCommand(sql, connection))
            {
                command.ExecuteNonQuery();
            }
        }
    }

    /// <summary>The jobs of the integration services.</summary>
    public class IntegrationTests : ErpStore
    {
        [Fact]
        public void SessionOpensAndClosesAndTheSchemeConfigurationAndCustomisationsAreServed()
        {
            string sessionID = Guid.NewGuid().ToString();
            CyraliaSessionContext context = _integration.OpenSession("manager", "", "Demo", sessionID);
            Assert.NotNull(context);
            _integration.ResetSessionContext(context, sessionID);
            _integration.CloseSession(sessionID);

            Assert.Equal(PasswordType.ClearText, _integration.GetAuthenticationScheme(_header).PasswordHandling);
            Configuration configuration = _integration.GetConfiguration(_header);
            Assert.Equal("1.0", configuration.SchemaVersion);
            Assert.NotNull(configuration.SyncSchema.SelectSingleNode("Entity[@Name='Account']"));
            Assert.NotNull(configuration.RTDSchema.SelectSingleNode("*[local-name()='View'][@Name='CustomerDataView']/*[@Name='CustomerAccountName']"));
            Assert.Contains("CustomerDataView", _integration.GetCustomisations(_header).CustomisationData.OuterXml);
        }

        private TransactionResult ExecuteAccount(string xml)
        {
            CurrencyISOCode pound = new CurrencyISOCode { Code = "GBP", Name = "Pound" };
            pound.Update();
            new FinancialCurrency { CurrencyISOCode = pound, CoreCurrencyRate = 1 }.Update();
            return Execute("account", xml);
        }

        [Fact]
        public void AccountsAreCreatedUpdatedAndDeletedAndComeBackInTheChangeLog()
        {
            TransactionResult created = ExecuteAccount("<account state='created' crmid='101'><type>customer</type><name>Dale Ltd</name><reference>DAL001</reference><currencyid>GBP</currencyid><creditlimit>300</creditlimit></account>");
            Assert.Equal(TransactionStatus.Success, created.Status);
            Assert.Equal(TransactionAction.Created, created.Action);
            TransactionResult updated = ExecuteAccount("<account state='updated' crmid='101' id='" + created.ID + "'><type>customer</type><name>Dale Group</name><currencyid>GBP</currencyid></account>");
            Assert.Equal(TransactionStatus.Success, updated.Status);

            ChangeLog log = _integration.GetChangeLog(new CyraliaSessionContext(1, "Demo"), "account", null, null);
            Assert.Contains(log.ChangeLogInstances, e => e.Instance.OuterXml.Contains("Dale Group") && e.Instance.Attributes["state"].Value == "Created");

            TransactionResult deleted = ExecuteAccount("<account state='deleted' crmid='101' id='" + created.ID + "'><type>customer</type></account>");
            Assert.Equal(TransactionAction.Deleted, deleted.Action);
            ChangeLog after = _integration.GetChangeLog(new CyraliaSessionContext(1, "Demo"), "account", log.ChangeLogInstances.Last().Token, null);
            Assert.Equal("Deleted", after.ChangeLogInstances.Last().Instance.Attributes["state"].Value);
        }

        [Fact]
        public void ACustomerIsCreatedWithItsContacts()
        {
            TransactionResult created = ExecuteAccount("<account state='created' crmid='102'><type>customer</type><name>Eve Ltd</name><reference>EVE001</reference>" +
                "<currencyid>GBP</currencyid><people><person state='created' crmid='p1'><firstname>Ann</firstname><lastname>Lee</lastname>" +
                "<emails><email state='created'><type>business</type><emailaddress>ann@eve.example</emailaddress></email></emails>" +
                "<phones><phone state='created'><type>business</type><countrycode>44</countrycode><areacode>01904</areacode><number>555123</number></phone></phones></person>" +
                "<person state='created' crmid='p2'><firstname>Bob</firstname><lastname>Ray</lastname></person></people></account>");
            Assert.True(created.Status == TransactionStatus.Success, created.Message);

            ChangeLog log = _integration.GetChangeLog(new CyraliaSessionContext(1, "Demo"), "account", null, null);
            string customer = log.ChangeLogInstances.Single(e => e.Instance.OuterXml.Contains("Eve Ltd")).Instance.OuterXml;
            Assert.Contains("<firstname>Ann</firstname>", customer);
            Assert.Contains("<firstname>Bob</firstname>", customer);

            // Each person's result carries the id of its own contact, which holds what the person brought.
            CustomerContact[] contacts = CustomerFactory.Factory.Fetch("EVE001").Contacts.Cast<CustomerContact>().ToArray();
            Func<string, CustomerContact> contactOf = crmID => contacts.Single(c => c.PrimaryKey.GetInt64().ToString() == _results.Single(r => r.CRMID == crmID).ID);
            TraderContactValue phone = contactOf("p1").DefaultTelephone;
            Assert.Equal("ann@eve.example", contactOf("p1").DefaultEmail.Value);
            Assert.Equal("44 01904 555123", phone.ValueCountryCode + " " + phone.ValueAreaCode + " " + phone.ValueSubscriberNumber);
            Assert.Equal("Bob", contactOf("p2").FirstName);
        }

        [Fact]
        public void TheAccountChangeLogCarriesSuppliers()
        {
            new PriceBand { Name = "Standard", ThisIsTheStandardBand = true }.Update();
            Assert.Equal(TransactionStatus.Success, ExecuteAccount("<account state='created' crmid='103'><type>supplier</type><name>Parts Ltd</name>" +
                "<reference>PAR001</reference><currencyid>GBP</currencyid></account>").Status);

            ChangeLog log = _integration.GetChangeLog(new CyraliaSessionContext(1, "Demo"), "account", null, null);
            Assert.Contains(log.ChangeLogInstances, e => e.Instance.OuterXml.Contains("Parts Ltd"));
        }

        [Fact]
        public void RealTimeDataIsSearchedSortedAndPaged()
        {
            SearchField search = new SearchField { Name = "AccountBalance", Operator = OperatorValue.GreaterThanEquals, Value = "60" };
            OrderFields order = new OrderFields { Name = "CustomerAccountName", Descending = "true" };
            XmlNode page = _integration.ViewRealTimeData("CustomerDataView", null, new[] { search }, new[] { order }, 1, 2, _header).RealTimeData;
            Assert.Equal("2", page.Attributes["TotalRows"].Value);
            Assert.Equal("Abbey Ltd", page.SelectSingleNode("Row/CustomerAccountName").InnerText);
        }
    }
}
