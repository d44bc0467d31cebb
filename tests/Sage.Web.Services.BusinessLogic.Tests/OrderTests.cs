using System.Collections.Generic;
using System.Linq;
using Sage.Accounting.OrderProcessing;
using Sage.Accounting.SOP;
using Sage.Web.Services.DataObjects;
using Sage.Web.Services.Framework;
using Xunit;

namespace Sage.Web.Services.BusinessLogic.Tests
{
    public class OrderTests : StockedCompany
    {
        /// <summary>An order or quote as the CRM sends it: the header, and its lines nested in one item change.</summary>
        private DataChange Document(string entity, string itemsName, params DataChange[] lines)
        {
            DataChange document = new DataChange(entity, ERPTransactionActionEnum.Created);
            document.ChangeList.Add("ForeignID", "9001");
            document.ChangeList.Add(SOPOrderQuote.CHANGE_CUSTOMERDBKEY, _customer.PrimaryKey.GetInt64().ToString());
            document.ChangeList.Add(SOPOrderQuote.CHANGE_CURRENCY, "GBP");
            document.ChangeList.Add(OrderQuote.CHANGE_WAREHOUSE, _warehouse.PrimaryKey.GetInt64().ToString());
            document.ChangeList.Add(SOPOrderQuote.CHANGE_BILLADDRESS, new[] { "1 High Street", "Leeds" });
            document.ChangeList.Add(SOPOrderQuote.CHANGE_SOPDOCDELADDRESS, new[] { "2 Dock Road", "Hull" });
            DataChange items = new DataChange(itemsName, ERPTransactionActionEnum.Created);
            items.ChangeList.Add(itemsName, lines.ToList());
            document.ChangeList.Add(itemsName, new List<DataChange> { items });
            return document;
        }

        private DataChange WidgetLine(int sequence, decimal quantity)
        {
            DataChange line = new DataChange("orderitem", ERPTransactionActionEnum.Created);
            line.ChangeList.Add("ForeignID", "line" + sequence);
            line.ChangeList.Add(SOPOrderQuoteLine.CHANGE_LINETYPE, LineTypeEnum.Standard);
            line.ChangeList.Add(SOPOrderQuoteLine.VALUE_STOCKITEMPRIMARYKEY, _widget.PrimaryKey.GetInt64());
            line.ChangeList.Add(SOPOrderQuoteLine.VALUE_SELLINGPRICEUNIT, _each.PrimaryKey.GetInt64().ToString());
            line.ChangeList.Add(SOPOrderQuoteLine.CHANGE_LINEQUANTITY, quantity);
            line.ChangeList.Add(SOPOrderQuoteLine.CHANGE_LISTPRICE, "8");
            line.ChangeList.Add(SOPOrderQuoteLine.VALUE_DONOTREPRICE, false);
            line.ChangeList.Add(SOPOrderQuoteLine.CHANGE_PRINTSEQUENCENUMBER, sequence);
            return line;
        }

        private static ERPTransactionResult[] ExecuteAll(string entityName, DataChange change)
        {
            TransactionList transactions = new TransactionList();
            transactions.TransactionsList.Add(change);
            return new EntityFactory().Create(entityName).ExecuteTransactions(transactions);
        }

        private static ERPTransactionResult Execute(string entityName, DataChange change)
        {
            return ExecuteAll(entityName, change).Single();
        }

        [Fact]
        public void OrdersAndQuotesArePostedWithTheirLinesAndTotals()
        {
            ERPTransactionResult order = Execute("Orders", Document("Orders", OrderQuote.CHANGE_ORDERITEMS, WidgetLine(2, 3), WidgetLine(1, 2)));
            Assert.True(order.Status == ERPTransactionStatusEnum.Success, order.Message);
            SOPOrders orders = new SOPOrders();
            orders.Find();
            Sage.Accounting.SOP.SOPOrder posted = orders.Cast<Sage.Accounting.SOP.SOPOrder>().Single();
            Assert.Equal(order.Message, posted.DocumentNo);
            Assert.Equal(new[] { 2m, 3m }, posted.Lines.Cast<SOPOrderReturnLine>().OrderBy(l => l.PrintSequenceNumber).Select(l => l.LineQuantity).ToArray());
            Assert.Equal(40m, posted.TotalNetValue);
            Assert.Equal(48m, posted.TotalGrossValue);

            ERPTransactionResult quote = Execute("Quotes", Document("Quotes", OrderQuote.CHANGE_QUOTEITEMS, WidgetLine(1, 1)));
            Assert.True(quote.Status == ERPTransactionStatusEnum.Success, quote.Message);

            ERPDataList changes = new EntityFactory().Create("Orders").GetChanges(new CyraliaApplication(), CyraliaDataWrapper.FIRSTTOKEN);
            Assert.Contains(changes.DataList, d => posted.DocumentNo.Equals(d.DataList[OrderQuote.CHANGE_DOCUMENTNO]));

            // An order update is acknowledged without change; order and quote deletes are not done here and answer a failed result.
            DataChange update = new DataChange("Orders", ERPTransactionActionEnum.Updated);
            update.ChangeList.Add("LocalID", order.ERPID);
            Assert.Equal(ERPTransactionStatusEnum.Success, Execute("Orders", update).Status);
            DataChange delete = new DataChange("Quotes", ERPTransactionActionEnum.Deleted);
            delete.ChangeList.Add("LocalID", quote.ERPID);
            Assert.Equal(ERPTransactionStatusEnum.UnrecoverableError, Execute("Quotes", delete).Status);
        }
    }
}
