using System.Collections.Generic;
using System.Linq;
using Sage.Accounting.SystemManager;
using Sage.Web.Services.DataObjects;
using Sage.Web.Services.Framework;
using Xunit;

namespace Sage.Web.Services.BusinessLogic.Tests
{
    public class AccountTests : ErpTestBase
    {
        public AccountTests()
        {
            CurrencyISOCode pound = new CurrencyISOCode { Code = "GBP", Name = "Pound" };
            pound.Update();
            new FinancialCurrency { CurrencyISOCode = pound, CoreCurrencyRate = 1 }.Update();
        }

        private static ERPTransactionResult Execute(ERPTransactionActionEnum action, Dictionary<string, object> values)
        {
            DataChange change = new DataChange("account", action);
            foreach (KeyValuePair<string, object> pair in values)
            {
                change.ChangeList.Add(pair.Key, pair.Value);
            }
            TransactionList transactions = new TransactionList();
            transactions.TransactionsList.Add(change);
            return new EntityFactory().Create("account").ExecuteTransactions(transactions).Single();
        }

        private static ERPTransactionResult CreateCustomer(string foreignID, string reference, string name)
        {
            return Execute(ERPTransactionActionEnum.Created, new Dictionary<string, object>
            {
                { "ForeignID", foreignID }, { "AccountType", "customer" }, { "AccountName", name },
                { "AccountReference", reference }, { "Currency", "GBP" }, { "CreditLimit", "500" }
            });
        }

        [Fact]
        public void AccountsAreCreatedUpdatedDeletedAndPagedOutByTokenWithTheDeleteLog()
        {
            ERPTransactionResult created = CreateCustomer("101", "abb001", "Abbey Ltd");
            Assert.True(created.Status == ERPTransactionStatusEnum.Success, created.Message);
            CreateCustomer("102", "BRO001", "Brown plc");
            string cole = CreateCustomer("103", "COL001", "Cole & Co").ERPID;

            Entity account = new EntityFactory().Create("account");
            ERPDataList first = account.GetChanges(new CyraliaApplication(), CyraliaDataWrapper.FIRSTTOKEN);
            Assert.Equal(new[] { "Abbey Ltd", "Brown plc" }, first.DataList.Select(d => d.DataList["AccountName"]).ToArray());
            Assert.Equal("ABB001", first.DataList[0].DataList["AccountReference"]);
            Assert.False(first.AtEnd);

            ERPTransactionResult updated = Execute(ERPTransactionActionEnum.Updated, new Dictionary<string, object>
            {
                { "ForeignID", "101" }, { "LocalID", created.ERPID }, { "AccountType", "customer" }, { "AccountName", "Abbey Group" }, { "Currency", "GBP" }
            });
            Assert.True(updated.Status == ERPTransactionStatusEnum.Success, updated.Message);
            Execute(ERPTransactionActionEnum.Deleted, new Dictionary<string, object> { { "ForeignID", "103" }, { "LocalID", cole }, { "AccountType", "customer" } });

            ERPDataList next = account.GetChanges(new CyraliaApplication(), first.DataList[1].Token);
            Assert.Equal(ERPChangeTypeEnum.ChangeCreateUpdate, next.DataList[0].ChangeType);
            Assert.Equal("Abbey Group", next.DataList[0].DataList["AccountName"]);
            Assert.Equal(ERPChangeTypeEnum.ChangeDelete, next.DataList.Last().ChangeType);
            Assert.Equal(cole, next.DataList.Last().DataList[ERPData.FOREIGN_ID]);
            Assert.Equal(2, next.DataList.Count);
            Assert.True(next.AtEnd);
        }
    }
}
