using System;
using System.Collections.Generic;
using System.Linq;
using Sage.Web.Services.Framework;

namespace Sage.Web.Services.DataViews
{
    /// <summary>
    /// Registers the data views of this assembly with the DataViewFactory, which creates this class
    /// by the name given in DataViews.xml.
    /// </summary>
    public class Initiator : IInitiateDataView
    {
        private static readonly Dictionary<string, Func<IDataView>> _views = new Dictionary<string, Func<IDataView>>
        {
            { CustomerAnalysisCodesDataView.DATAVIEWNAME, () => new CustomerAnalysisCodesDataView() },
            { CustomerDataView.DATAVIEWNAME, () => new CustomerDataView() },
            { CustomerMemosDataView.DATAVIEWNAME, () => new CustomerMemosDataView() },
            { CustomerPeriodTurnoverDataView.DATAVIEWNAME, () => new CustomerPeriodTurnoverDataView() },
            { CustomerProjectsDataView.DATAVIEWNAME, () => new CustomerProjectsDataView() },
            { CustomerSalesOrdersLinesDataView.DATAVIEWNAME, () => new CustomerSalesOrdersLinesDataView() },
            { CustomerTranMemosDataView.DATAVIEWNAME, () => new CustomerTranMemosDataView() },
            { CustomerTransactionsDataView.DATAVIEWNAME, () => new CustomerTransactionsDataView() },
            { CustomerYearTurnoverDataView.DATAVIEWNAME, () => new CustomerYearTurnoverDataView() },
            { InvoicesForOrderLinesDataView.DATAVIEWNAME, () => new InvoicesForOrderLinesDataView() },
            { InvsForPOPOrderLinesDataView.DATAVIEWNAME, () => new InvsForPOPOrderLinesDataView() },
            { POPReceiptLinesDataView.DATAVIEWNAME, () => new POPReceiptLinesDataView() },
            { PurchaseOrdersDataView.DATAVIEWNAME, () => new PurchaseOrdersDataView() },
            { SOPBackToBackDataView.DATAVIEWNAME, () => new SOPBackToBackDataView() },
            { SOPDespatchLinesDataView.DATAVIEWNAME, () => new SOPDespatchLinesDataView() },
            { SYSFinancialYearDataView.DATAVIEWNAME, () => new SYSFinancialYearDataView() },
            { SalesOrderLinesDataView.DATAVIEWNAME, () => new SalesOrderLinesDataView() },
            { StockItemView.DATAVIEWNAME, () => new StockItemView() },
            { SupplierPeriodTurnoverDataView.DATAVIEWNAME, () => new SupplierPeriodTurnoverDataView() },
            { SupplierPurchaseOrdersLinesDataView.DATAVIEWNAME, () => new SupplierPurchaseOrdersLinesDataView() },
            { SupplierTranMemosDataView.DATAVIEWNAME, () => new SupplierTranMemosDataView() },
            { SupplierTransactionsDataView.DATAVIEWNAME, () => new SupplierTransactionsDataView() },
            { SupplierYearTurnoverDataView.DATAVIEWNAME, () => new SupplierYearTurnoverDataView() },
        };

        public IDataView CreateDataView(string name)
        {
            Func<IDataView> create;
            return _views.TryGetValue(name, out create) ? create() : null;
        }

        public List<string> GetDataViewList()
        {
            return _views.Keys.ToList();
        }
    }
}
