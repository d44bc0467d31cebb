/*
 * Exposes purchase receipt and return lines as a data view: the constructor joins each
 * POPReceiptReturnLine row to its item link, stock item, warehouse item, warehouse and order line
 * over a POPReceiptLinesView collection. The inherited FetchData adds the caller's filters and
 * sorts to that collection, runs Find and copies the columns in _fields into an ERPDataList named
 * by DATAVIEWNAME.
 */
using System;
using System.Collections.Generic;
using Sage.ObjectStore;

namespace Sage.Web.Services.DataViews
{
	public class POPReceiptLinesDataView : Sage.Web.Services.DataViews.DataView
	{
		#region Constructor
		public POPReceiptLinesDataView()
		{
            #region Joins array initialisation
            // Every join is left outer, so a receipt line with no matching link, item, warehouse
            // or order line is still returned, with those joined columns empty.
            List<global::Sage.ObjectStore.Join> listJoins = new List<global::Sage.ObjectStore.Join>();
            Join joinPOPStandardItemLink = new Join("POPReceiptReturnLine", "POPStandardItemLink", "POPOrderReturnLineID", "POPOrderReturnLineID");
            joinPOPStandardItemLink.Type = global::Sage.Common.Data.JoinType.LeftOuterJoin;
            listJoins.Add(joinPOPStandardItemLink);
            Join joinStockItem = new Join("POPStandardItemLink", "StockItem", "ItemID", "ItemID");
            joinStockItem.Type = global::Sage.Common.Data.JoinType.LeftOuterJoin;
            listJoins.Add(joinStockItem);            
            Join joinWarehouseItem = new Join("POPStandardItemLink", "WarehouseItem", "WarehouseItemID", "WarehouseItemID");
            joinWarehouseItem.Type = global::Sage.Common.Data.JoinType.LeftOuterJoin;
            listJoins.Add(joinWarehouseItem);            
            // Warehouse hangs off WarehouseItem, not the receipt line, so a line whose item link
            // has no warehouse item also gets no warehouse.
            Join joinWarehouse = new Join("WarehouseItem", "Warehouse", "WarehouseID", "WarehouseID");
            joinWarehouse.Type = global::Sage.Common.Data.JoinType.LeftOuterJoin;
            listJoins.Add(joinWarehouse);
            Join joinPOPOrderReturnLine = new Join("POPReceiptReturnLine", "POPOrderReturnLine", "POPOrderReturnLineID", "POPOrderReturnLineID");
            joinPOPOrderReturnLine.Type = global::Sage.Common.Data.JoinType.LeftOuterJoin;
            listJoins.Add(joinPOPOrderReturnLine);
            #endregion

            _dataObject = new ERPCollection<Sage.Web.Services.DataViews.ObjectStoreViews.POPReceiptLinesView>(listJoins);
        }

		/// <summary>
		/// These resource names are fixed strings rather than names built from the type, so
		/// renaming the class does not change which embedded resources GetSchema and
		/// GetCustomisations read.
		/// </summary>
		private static string _xmlFileName = "Sage.Web.Services.DataViews.OrderReceiptLinesDataView.FieldList.xml";
		private static string _customisationFileName = "Sage.Web.Services.DataViews.OrderReceiptLinesDataView.Customisations.xml";

		#endregion Constructor

		#region Fields
		public const string DATAVIEWNAME = "POPReceiptLinesDataView";

		private ERPCollection<Sage.Web.Services.DataViews.ObjectStoreViews.POPReceiptLinesView> _dataObject;

		/// <summary>
		/// ProcessResults reads these column names from each row, in this order; a name the row
		/// view lacks makes it throw "Error adding field".
		/// </summary>
		private static string[] _fields = new string[] { 
				"POPReceiptReturnLineID", "POPOrderReturnLineID",
				"StockItemCode", "StockItemDescription", "ReceiptReturnDate",
				"ReceiptReturnQuantity", "Warehouse"};

		private static string[] _excludePrefix = new string[] { 
				"POPReceiptReturnLineID", "POPOrderReturnLineID" };
		#endregion

		#region Properties

		public override string Name
		{
			get
			{
				return Sage.Web.Services.DataViews.POPReceiptLinesDataView.DATAVIEWNAME;
			}
		}

        public override string ForeignID
        {
            get { 
			    // ApplyFilters renames a filter called intforeignid to this column, so a caller
			    // can ask for the receipt lines of one order line.
			    return "POPOrderReturnLineID"; 
			}
        }

        protected override Sage.Common.DataAccess.ViewCollection DataObject
        {
            get 
            { 
                return _dataObject; 
            }
        }

        protected override string[] Fields
        {
            get 
            { 
                return _fields; 
            }
        }

        protected override string XMLFileName
        {
            get 
            { 
                return _xmlFileName; 
            }
        }

        public override string ExternalPrefix
        {
            get 
            { 
			    return "S200porl_";
            }
        }

        public override Dictionary<string, object> ExcludePrefix
        {
            get
            {
                // The base getter returns a new case-insensitive dictionary on each call, so
                // adding these keys never collides with an earlier call's keys.
                Dictionary<string, object> returnValue = base.ExcludePrefix;
                foreach (string item in _excludePrefix)
                {
                    returnValue.Add(item, null);
                }
                return returnValue;
            }
        }

        public override string CustomisationFileName
        {
            get {return _customisationFileName;}
        }

        #endregion
    }
}
