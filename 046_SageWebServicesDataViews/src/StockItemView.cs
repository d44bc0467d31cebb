/*
 * Defines a data view of stock items with their product group and warehouse. The constructor
 * left-joins StockItem to ProductGroup, and through SOPStandardItemLink and WarehouseItem to
 * Warehouse. It wraps these joins in an ERPCollection of StockItemOSView. The overrides give the
 * DataView base the name, the foreign column, five fields, the resource names and a prefix.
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
    /// Class   : StockItemView
    /// Purpose : Represents a "View" on stock items, with their product group and warehouse.
    /// </summary>
    public class StockItemView : DataView
    {
        #region Fields
        public const string DATAVIEWNAME = "StockItemView";
        private const string FOREIGNIDCOLUMN = "StockItemID";
        private static string _xmlFileName = "Sage.Web.Services.DataViews.StockItemDataView.FieldList.xml";
        private static string _customisationFileName = "Sage.Web.Services.DataViews.StockItemDataView.Customisations.xml";

        private ERPCollection<StockItemOSView> _dataObject;
        #endregion

        /// <summary>
        /// Returned as they are by Fields and shared by every instance.
        /// </summary>
        private static string[] _fields = { "Code", "Description", "ItemID", "ProductGroupName", "WarehouseName" }; 

        public StockItemView()
        {
            List<Join> joins = new List<Join>();

            // Each of the last three joins starts from the table the one before it brought in.
            // Because they are left joins, an item with no link still gives a row, while an item
            // linked to three warehouse items gives three rows.
            joins.Add(new Join("StockItem", "ProductGroup", "ProductGroupID", "ProductGroupID") { Type = JoinType.Left });
            joins.Add(new Join("StockItem", "SOPStandardItemLink", "ItemID", "ItemID") { Type = JoinType.Left });
            joins.Add(new Join("SOPStandardItemLink", "WarehouseItem", "WarehouseItemID", "WarehouseItemID") { Type = JoinType.Left });
            joins.Add(new Join("WarehouseItem", "Warehouse", "WarehouseID", "WarehouseID") { Type = JoinType.Left });

            _dataObject = new ERPCollection<StockItemOSView>(joins);
        }

        #region View Overrides
        public override string Name
        {
            get { return DATAVIEWNAME; }
        }

        /// <summary>
        /// Column used to link our data view to related records
        /// </summary>
        public override string ForeignID
        {
            get { return FOREIGNIDCOLUMN; }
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

        /// <summary>
        /// This class does not override ExcludePrefix, so the base exclusion list is used
        /// unchanged.
        /// </summary>
        public override string ExternalPrefix
        {
            get { return "S200stock_"; }
        }

        public override string CustomisationFileName
        {
            get { return _customisationFileName; }
        }
        #endregion
    }
}
