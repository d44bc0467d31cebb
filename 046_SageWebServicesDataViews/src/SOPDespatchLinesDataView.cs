/*
 * Defines the data view of the despatches made against a sales order line. The constructor joins
 * SOPDespatchReceiptLine to the item link, stock item, warehouse item, warehouse and order line
 * tables, all as left joins. It wraps them in an ERPCollection of SOPDespatchLinesView. The
 * overrides then hand the DataView base the view name, SOPOrderReturnLineID as the foreign column,
 * seven fields, the resource names, the prefix and the two ID names for the exclusion list.
 */
using System;
using System.Collections.Generic;
using Sage.Common.Data;
using Sage.Common.DataAccess;
using Sage.ObjectStore;
using Sage.Web.Services.DataViews.ObjectStoreViews;

namespace Sage.Web.Services.DataViews
{
    /// <summary>
    /// Class   : SOPDespatchLinesDataView
    /// Purpose : This class wraps the sales order despatch lines view, giving the despatches made against a sales order line.
    /// </summary>
    public class SOPDespatchLinesDataView : DataView
    {
        #region Fields
        public const string DATAVIEWNAME = "SOPDespatchLinesDataView";
        /// <summary>
        /// Both resource names use OrderDespatchLinesDataView rather than the class name.
        /// </summary>
        private static string _xmlFileName = "Sage.Web.Services.DataViews.OrderDespatchLinesDataView.FieldList.xml";
        private static string _customisationFileName = "Sage.Web.Services.DataViews.OrderDespatchLinesDataView.Customisations.xml";

        private ERPCollection<SOPDespatchLinesView> _dataObject;
        #endregion

        /// <summary>
        /// The seven names match the property names of SOPDespatchLinesView, not the underlying
        /// column names.
        /// </summary>
        private static string[] _fields = {
                                          "SOPDespatchReceiptLineID",
                                          "SOPOrderReturnLineID",
                                          "StockItemCode",
                                          "StockItemDescription",
                                          "DespatchReceiptDate",
                                          "DespatchReceiptQuantity",
                                          "Warehouse",
                                          };

        /// <summary>
        /// Only the two ID columns go to the exclusion list; the descriptive fields do not.
        /// </summary>
        private static string[] _excludePrefix = new[]
        {
             "SOPDespatchReceiptLineID",
             "SOPOrderReturnLineID"
        };

        public SOPDespatchLinesDataView()
        {
            // Warehouse is reached through SOPStandardItemLink and then WarehouseItem, each join
            // starting from the table the earlier one brought in. Because the joins are left
            // joins, a despatch line missing any link in that chain is still returned, with no
            // warehouse match.
            List<Join> joins = new List<Join>()
                                   {
                                       new Join("SOPDespatchReceiptLine", "SOPStandardItemLink", "SOPOrderReturnLineID", "SOPOrderReturnLineID") { Type=JoinType.Left },
                                       new Join("SOPStandardItemLink", "StockItem", "ItemID", "ItemID") { Type=JoinType.Left },
                                       new Join("SOPStandardItemLink", "WarehouseItem", "WarehouseItemID", "WarehouseItemID") { Type=JoinType.Left },
                                       new Join("WarehouseItem", "Warehouse", "WarehouseID", "WarehouseID") { Type=JoinType.Left },
                                       new Join("SOPDespatchReceiptLine", "SOPOrderReturnLine", "SOPOrderReturnLineID", "SOPOrderReturnLineID") { Type=JoinType.Left }
                                   };

            // The final join to SOPOrderReturnLine supplies the ItemCode and ItemDescription
            // columns that SOPDespatchLinesView reads.
            _dataObject = new ERPCollection<SOPDespatchLinesView>(joins);
        }

        #region View Overrides
        public override string Name
        {
            get { return DATAVIEWNAME;}
        }

        /// <summary>
        /// Returns the column within the View which we will use in the predicate argument to the
        /// BusinessLibrary query as a foreign key: in this case, the sales order line
        /// </summary>
        public override string ForeignID
        {
            get { return "SOPOrderReturnLineID"; }
        }

        protected override ViewCollection DataObject
        {
            get { return _dataObject; }
        }

        protected override string[] Fields
        {
            get { return _fields; }
        }

        protected override string XMLFileName
        {
            get { return _xmlFileName; }
        }

        public override string ExternalPrefix
        {
            get { return "S200sodl_"; }
        }

        public override Dictionary<string, object> ExcludePrefix
        {
            get
            {
                // Dictionary.Add throws on a key that is already present, so neither ID may
                // already be in the base list.
                var excludeList = base.ExcludePrefix;

                foreach (string name in _excludePrefix)
                {
                    excludeList.Add(name, null);
                }

                return excludeList;
            }
        }

        public override string CustomisationFileName
        {
            get { return _customisationFileName; }
        }
        #endregion

    }
}
