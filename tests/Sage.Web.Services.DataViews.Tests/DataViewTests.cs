using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using Mono.Data.Sqlite;
using Sage.ObjectStore;
using Sage.Web.Services.Framework;
using Xunit;

namespace Sage.Web.Services.DataViews.Tests
{
    public class DataViewTests : IDisposable
    {
        private readonly string _database = Path.Combine(Path.GetTempPath(), "erp-" + Guid.NewGuid().ToString("N") + ".sqlite");

        public DataViewTests()
        {
            ObjectStoreDatabase.Path = _database;
        }

        public void Dispose()
        {
            SqliteConnection.ClearAllPools();
            File.Delete(_database);
        }

        private static void Run(string sql)
        {
            using (SqliteConnection connection = ObjectStoreDatabase.Open())
            using (SqliteCommand command = new SqliteCommand(sql, connection))
            {
                command.ExecuteNonQuery();
            }
        }

        private static ERPDataList Fetch(string view, List<OrderBy> orderBy, params FilterBy[] filterBy)
        {
            return DataViewFactory.Factory.GetView(view).FetchData(orderBy, filterBy.ToList());
        }

        private static FilterBy Filter(string name, FilterOperator op, string value)
        {
            return new FilterBy { Name = name, Operator = op, Value = value };
        }

        [Fact]
        public void CustomerViewReturnsTheInsertedRowsFilteredAndSorted()
        {
            Run("CREATE TABLE SLCustomerAccount (SLCustomerAccountID INTEGER, CustomerAccountNumber TEXT, CustomerAccountName TEXT, CustomerAccountShortName TEXT," +
                " AccountBalance NUMERIC, CreditLimit NUMERIC, DefaultNominalAccountNumber TEXT, DefaultNominalCostCentre TEXT, DefaultNominalDepartment TEXT," +
                " AccountIsOnHold INTEGER, AccountOpened DATETIME, DateOfLastTransaction DATETIME, ValueOfCurrentOrdersInSOP NUMERIC);" +
                "INSERT INTO SLCustomerAccount VALUES (1, 'ABB001', 'Abbey Ltd', 'ABBEY', 100, 500, '1100', '', '', 0, '2020-01-02 00:00:00', NULL, 0);" +
                "INSERT INTO SLCustomerAccount VALUES (2, 'BRO001', 'Brown plc', 'BROWN', 900, 1000, '1100', '', '', 1, '2021-03-04 00:00:00', NULL, 25);" +
                "INSERT INTO SLCustomerAccount VALUES (3, 'COL001', 'Cole & Co', 'COLE', 40, 200, '1100', '', '', 0, '2022-05-06 00:00:00', NULL, 0);");

            ERPDataList result = Fetch("CustomerDataView", new List<OrderBy> { new OrderBy("CustomerAccountName", false) },
                Filter("AccountBalance", FilterOperator.GreaterThanOrEqual, "100"));

            Assert.Equal(new[] { "Brown plc", "Abbey Ltd" }, result.DataList.Select(r => (string)r.DataList["CustomerAccountName"]).ToArray());
            Assert.Equal(100.0, Convert.ToDouble(result.DataList[0].DataList["AvailableCredit"]));
            Assert.Equal("CustomerDataView", result.EntityName);
        }

        [Fact]
        public void SalesOrderLinesViewJoinsTheLineTablesForTheRequestedOrder()
        {
            Run("CREATE TABLE SOPOrderReturn (SOPOrderReturnID INTEGER, CustomerID INTEGER, DocumentNo TEXT, CustomerDocumentNo TEXT);" +
                "CREATE TABLE SOPOrderReturnLine (SOPOrderReturnLineID INTEGER, SOPOrderReturnID INTEGER, PrintSequenceNumber INTEGER, ItemCode TEXT, ItemDescription TEXT," +
                " LineQuantity NUMERIC, UnitSellingPrice NUMERIC, UnitDiscountPercent NUMERIC, LineTaxValue NUMERIC, TaxCodeID INTEGER, AllocatedQuantity NUMERIC," +
                " DespatchReceiptQuantity NUMERIC, LineTotalValue NUMERIC, POPOrder TEXT, LineIsComplete INTEGER, LineTypeID INTEGER, StockItemTypeID INTEGER);" +
                "CREATE TABLE SOPStandardItemLink (SOPOrderReturnLineID INTEGER, ItemID INTEGER);" +
                "CREATE TABLE SYSTaxRate (SYSTaxRateID INTEGER, Code INTEGER);" +
                "CREATE TABLE OrderReturnLineType (OrderReturnLineTypeID INTEGER, Name TEXT);" +
                "CREATE TABLE StockItemType (StockItemTypeID INTEGER, Name TEXT);" +
                "CREATE TABLE SLCustomerAccount (SLCustomerAccountID INTEGER, CustomerAccountName TEXT);" +
                "CREATE TABLE SLCustomerLocation (SLCustomerAccountID INTEGER, PostCode TEXT);" +
                "INSERT INTO SOPOrderReturn VALUES (1, 5, '0000001', 'PO-9'), (2, 5, '0000002', 'PO-10');" +
                "INSERT INTO SOPOrderReturnLine VALUES (11, 1, 2, 'WIDGET', 'Widget', 3, 10, 0, 6, 1, 3, 0, 30, '', 0, 0, 1)," +
                " (12, 1, 1, 'BOLT', 'Bolt', 10, 1, 0, 2, 1, 0, 0, 10, '', 0, 0, 1), (21, 2, 1, 'NUT', 'Nut', 1, 1, 0, 0, 1, 0, 0, 1, '', 0, 0, 1);" +
                "INSERT INTO SOPStandardItemLink VALUES (11, 101), (12, 102), (21, 103);" +
                "INSERT INTO SYSTaxRate VALUES (1, 20); INSERT INTO OrderReturnLineType VALUES (0, 'Standard'); INSERT INTO StockItemType VALUES (1, 'Stock');" +
                "INSERT INTO SLCustomerAccount VALUES (5, 'Abbey Ltd'); INSERT INTO SLCustomerLocation VALUES (5, 'AB1 2CD');");

            ERPDataList result = Fetch("SalesOrderLinesDataView", new List<OrderBy> { new OrderBy("PrintSequenceNumber", true) },
                Filter("soporderreturnid", FilterOperator.Equal, "1"));

            Assert.Equal(new[] { "BOLT", "WIDGET" }, result.DataList.Select(r => (string)r.DataList["ItemCode"]).ToArray());
            Assert.Equal(102L, Convert.ToInt64(result.DataList[0].DataList["ItemID"]));
            Assert.Equal("Abbey Ltd", result.DataList[0].DataList["CustomerAccountName"]);
            Assert.Equal("AB1 2CD", result.DataList[0].DataList["PostCode"]);
            Assert.Equal("Stock", result.DataList[1].DataList["StockItemType"]);
        }

        [Fact]
        public void CustomerTransactionsViewComputesAndFiltersTheOutstandingValue()
        {
            Run("CREATE TABLE SLPostedCustomerTran (SLPostedCustomerTranID INTEGER, SLCustomerAccountID INTEGER, SYSTraderTranTypeID INTEGER, Source INTEGER," +
                " TransactionDate DATETIME, TransactionReference TEXT, GoodsValueInAccountCurrency NUMERIC, TaxValue NUMERIC, DiscountValue NUMERIC," +
                " DiscountPercentage NUMERIC, DaysDiscountValid TEXT, AllocatedValue NUMERIC, DueDate DATETIME, PostedDate DATETIME, UniqueReferenceNumber TEXT);" +
                "CREATE TABLE SYSTraderTranType (SYSTraderTranTypeID INTEGER, Name TEXT); CREATE TABLE SYSModule (SYSModuleID INTEGER, Name TEXT);" +
                "INSERT INTO SYSTraderTranType VALUES (4, 'Invoice'); INSERT INTO SYSModule VALUES (1, 'Sales Ledger');" +
                "INSERT INTO SLPostedCustomerTran VALUES (1, 9, 4, 1, '2026-01-01 00:00:00', 'INV1', 100, 20, 0, 0, '0', 40, NULL, NULL, 'U1')," +
                " (2, 9, 4, 1, '2026-02-01 00:00:00', 'INV2', 50, 10, 0, 0, '0', 50, NULL, NULL, 'U2')," +
                " (3, 9, 4, 1, '2026-03-01 00:00:00', 'INV3', 70, 14, 0, 0, '0', 0, NULL, NULL, 'U3')," +
                " (4, 8, 4, 1, '2026-04-01 00:00:00', 'INV4', 70, 14, 0, 0, '0', 0, NULL, NULL, 'U4');");

            ERPDataList result = Fetch("CustomerTransactionsDataView", new List<OrderBy> { new OrderBy("TransactionDate", true) },
                Filter("intforeignid", FilterOperator.Equal, "9"),
                Filter("HasOutstandingValue", FilterOperator.Equal, "Y"),
                new FilterBy { Name = "TransactionReference", Operator = FilterOperator.NotIn, Values = new object[] { "INV3" } });

            ERPData only = Assert.Single(result.DataList);
            Assert.Equal("INV1", only.DataList["TransactionReference"]);
            Assert.Equal(60m, only.DataList["HasOutstandingValue"]);
            Assert.Equal("Invoice", only.DataList["SYSTraderTranType"]);
        }

        [Theory]
        [InlineData("CustomerTransactionsDataView", "SLPostedCustomerTran", "SLCustomerAccountID")]
        [InlineData("SupplierTransactionsDataView", "PLPostedSupplierTran", "PLSupplierAccountID")]
        public void TransactionsViewSortsInTheRequestedDirection(string view, string table, string account)
        {
            Run("CREATE TABLE " + table + " (" + table + "ID INTEGER, " + account + " INTEGER, SYSTraderTranTypeID INTEGER, Source INTEGER," +
                " TransactionDate DATETIME, TransactionReference TEXT, GoodsValueInAccountCurrency NUMERIC, TaxValue NUMERIC, DiscountValue NUMERIC," +
                " DiscountPercentage NUMERIC, DaysDiscountValid TEXT, AllocatedValue NUMERIC, DueDate DATETIME, PostedDate DATETIME, UniqueReferenceNumber TEXT);" +
                "CREATE TABLE SYSTraderTranType (SYSTraderTranTypeID INTEGER, Name TEXT); CREATE TABLE SYSModule (SYSModuleID INTEGER, Name TEXT);" +
                "INSERT INTO SYSTraderTranType VALUES (4, 'Invoice'); INSERT INTO SYSModule VALUES (1, 'Ledger');" +
                "INSERT INTO " + table + " VALUES (1, 9, 4, 1, '2026-02-01 00:00:00', 'INV2', 100, 20, 0, 0, '0', 0, NULL, NULL, 'U2')," +
                " (2, 9, 4, 1, '2026-01-01 00:00:00', 'INV1', 50, 10, 0, 0, '0', 0, NULL, NULL, 'U1')," +
                " (3, 9, 4, 1, '2026-03-01 00:00:00', 'INV3', 70, 14, 0, 0, '0', 0, NULL, NULL, 'U3');");

            ERPDataList ascending = Fetch(view, new List<OrderBy> { new OrderBy("TransactionDate", true) }, Filter("intforeignid", FilterOperator.Equal, "9"));
            ERPDataList descending = Fetch(view, new List<OrderBy> { new OrderBy("TransactionDate", false) }, Filter("intforeignid", FilterOperator.Equal, "9"));

            Assert.Equal(new[] { "INV1", "INV2", "INV3" }, ascending.DataList.Select(r => (string)r.DataList["TransactionReference"]).ToArray());
            Assert.Equal(new[] { "INV3", "INV2", "INV1" }, descending.DataList.Select(r => (string)r.DataList["TransactionReference"]).ToArray());
        }

        [Fact]
        public void CustomerProjectsViewGivesARowForEachBillLineOfTheCustomersProjects()
        {
            Run("CREATE TABLE SLCustomerAccount (SLCustomerAccountID INTEGER, CustomerAccountNumber TEXT);" +
                "CREATE TABLE BLContract (BLContractID INTEGER, SLCustomerID INTEGER, PCProjectItemID INTEGER, PriceQuoted NUMERIC, Quantity NUMERIC, BillableValue NUMERIC, OutstandingToBill NUMERIC);" +
                "CREATE TABLE PCProjectItem (PCProjectItemID INTEGER, Title TEXT, Code TEXT, PCProjectItemTypeID INTEGER, ProjectStatusID INTEGER);" +
                "CREATE TABLE PCProjectItemStatus (PCProjectItemStatusID INTEGER, Description TEXT);" +
                "CREATE TABLE BLBillLine (BLBillLineID INTEGER, BLContractID INTEGER, BLBillID INTEGER, Description TEXT, TotalNetValue NUMERIC, TotalTaxValue NUMERIC, Quantity NUMERIC);" +
                "CREATE TABLE BLBill (BLBillID INTEGER, BillNumber TEXT);" +
                "INSERT INTO SLCustomerAccount VALUES (1, 'ABB001'), (2, 'BRO001'); INSERT INTO PCProjectItem VALUES (7, 'Quay wall', 'P7', 0, 1);" +
                "INSERT INTO PCProjectItemStatus VALUES (1, 'Live'); INSERT INTO BLContract VALUES (3, 1, 7, 900, 3, 900, 300);" +
                "INSERT INTO BLBill VALUES (5, 'B005'); INSERT INTO BLBillLine VALUES (51, 3, 5, 'Stage 1', 300, 60, 1), (52, 3, 5, 'Stage 2', 300, 60, 1);");

            ERPDataList result = Fetch("CustomerProjectsDataView", new List<OrderBy> { new OrderBy("Description", true) }, Filter("intforeignid", FilterOperator.Equal, "1"));

            Assert.Equal(new[] { "Stage 1", "Stage 2" }, result.DataList.Select(r => (string)r.DataList["Description"]).ToArray());
            Assert.Equal("Quay wall", result.DataList[0].DataList["ProjectTitle"]);
            Assert.Equal("B005", result.DataList[0].DataList["BillNumber"]);
            Assert.Equal(900.0, Convert.ToDouble(result.DataList[0].DataList["PriceQuoted"]));
        }

        [Fact]
        public void CustomerPeriodTurnoverViewGivesOnlyThePeriodsOfTheCurrentFinancialYear()
        {
            Run("CREATE TABLE SYSFinancialYear (SYSFinancialYearID INTEGER, FinancialYearStartDate DATETIME, YearRelativeToCurrentYear INTEGER, NumberOfPeriodsInYear INTEGER);" +
                "CREATE TABLE SLCustomerAccount (SLCustomerAccountID INTEGER, CustomerAccountNumber TEXT);" +
                "CREATE TABLE SLAnalysisPeriod (SLAnalysisPeriodID INTEGER, PeriodReference TEXT, StartDate DATETIME, EndDate DATETIME);" +
                "CREATE TABLE SLCustomerPeriodValue (SLCustomerAccountID INTEGER, SLAnalysisPeriodID INTEGER, TotalInvoiceValueToDate NUMERIC, TotalCreditNoteValueToDate NUMERIC," +
                " TotalCashValueToDate NUMERIC, TotalProfitValueToDate NUMERIC, TotalInvoiceValueToDateInBase NUMERIC, TotalCredNoteValueToDateInBase NUMERIC," +
                " TotalCashValueToDateInBase NUMERIC, TotalProfitValueToDateInBase NUMERIC, ExchangeRateGainOrLoss NUMERIC, TotalFinanceChargesApplied NUMERIC);" +
                "INSERT INTO SYSFinancialYear VALUES (1, '2024-04-01 00:00:00', -1, 12), (2, '2025-04-01 00:00:00', 0, 12), (3, '2026-04-01 00:00:00', 1, 12);" +
                "INSERT INTO SLCustomerAccount VALUES (1, 'ABB001');" +
                "INSERT INTO SLAnalysisPeriod VALUES (1, '2024/1', '2024-04-01 00:00:00', '2024-04-30 00:00:00'), (2, '2025/1', '2025-04-01 00:00:00', '2025-04-30 00:00:00')," +
                " (3, '2025/2', '2025-05-01 00:00:00', '2025-05-31 00:00:00'), (4, '2026/1', '2026-04-01 00:00:00', '2026-04-30 00:00:00');" +
                "INSERT INTO SLCustomerPeriodValue VALUES (1, 1, 10, 0, 0, 0, 10, 0, 0, 0, 0, 0), (1, 2, 20, 0, 0, 0, 20, 0, 0, 0, 0, 0)," +
                " (1, 3, 30, 0, 0, 0, 30, 0, 0, 0, 0, 0), (1, 4, 40, 0, 0, 0, 40, 0, 0, 0, 0, 0);");

            ERPDataList result = Fetch("CustomerPeriodTurnoverDataView", new List<OrderBy>(), Filter("intforeignid", FilterOperator.Equal, "1"));

            Assert.Equal(new[] { "2025/1", "2025/2" }, result.DataList.Select(r => (string)r.DataList["PeriodReference"]).ToArray());
            Assert.Equal(20.0, Convert.ToDouble(result.DataList[0].DataList["InvoiceValueToDate"]));
        }

        [Fact]
        public void BackToBackViewGivesEachPurchaseLineItsOwnRequestedDelivery()
        {
            Run("CREATE TABLE POPOrderReturnLine (POPOrderReturnLineID INTEGER, POPOrderReturnID INTEGER, ItemCode TEXT, LineQuantity NUMERIC);" +
                "CREATE TABLE POPOrderReturn (POPOrderReturnID INTEGER, DocumentNo TEXT, SupplierID INTEGER);" +
                "CREATE TABLE PLSupplierAccount (PLSupplierAccountID INTEGER, SupplierAccountName TEXT);" +
                "CREATE TABLE SOPOrderReturnLine (SOPOrderReturnLineID INTEGER, SOPOrderReturnID INTEGER, POPOrderReturnLineID INTEGER);" +
                "CREATE TABLE SOPOrderReturn (SOPOrderReturnID INTEGER, DocumentNo TEXT, DocumentDate DATETIME);" +
                "CREATE TABLE RequestedDeliveryDate (POPOrderReturnLineID INTEGER, Quantity NUMERIC, DeliveryDate DATETIME);" +
                "INSERT INTO POPOrderReturn VALUES (1, 'PO1', 4); INSERT INTO PLSupplierAccount VALUES (4, 'Dale Supplies');" +
                "INSERT INTO POPOrderReturnLine VALUES (1, 1, 'BOLT', 5), (2, 1, 'NUT', 7);" +
                "INSERT INTO SOPOrderReturn VALUES (9, 'SO9', '2026-01-05 00:00:00'); INSERT INTO SOPOrderReturnLine VALUES (91, 9, 1), (92, 9, 2);" +
                "INSERT INTO RequestedDeliveryDate VALUES (1, 5, '2026-02-01 00:00:00'), (2, 7, '2026-03-01 00:00:00');");

            ERPDataList result = Fetch("SOPBackToBackDataView", new List<OrderBy>(), Filter("SOPOrderReturnID", FilterOperator.Equal, "9"));

            ERPData[] rows = result.DataList.OrderBy(r => (string)r.DataList["StockItemCode"]).ToArray();
            Assert.Equal(new[] { "BOLT", "NUT" }, rows.Select(r => (string)r.DataList["StockItemCode"]).ToArray());
            Assert.Equal(new[] { 5.0, 7.0 }, rows.Select(r => Convert.ToDouble(r.DataList["RequestedDelQty"])).ToArray());
            Assert.Equal(new DateTime(2026, 3, 1), Convert.ToDateTime(rows[1].DataList["RequestedDelDate"]));
            Assert.Equal("Dale Supplies", rows[1].DataList["SupplierAccountName"]);
        }

        [Fact]
        public void RegistryServesEveryViewWithItsSchema()
        {
            List<string> names = DataViewFactory.Factory.GetAllViewNames();
            Assert.Equal(23, names.Count);

            IDataView view = DataViewFactory.Factory.GetView("CustomerTransactionsDataView");
            Assert.Equal("S200slpt_", view.GetSchema().Attributes["Prefix"].Value);
            Assert.Equal("datetime", view.GetFieldType("TransactionDate"));
            Assert.NotNull(view.GetCustomisations());
            Assert.Throws<ArgumentOutOfRangeException>(() => DataViewFactory.Factory.GetView("NoSuchView"));
        }
    }
}
