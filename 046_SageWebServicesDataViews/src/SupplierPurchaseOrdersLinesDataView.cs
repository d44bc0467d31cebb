using Sage.Common.DataAccess;
using Sage.Common.Data;

using Sage.ObjectStore;

using Sage.Web.Services.Framework;
using Sage.Web.Services.DataViews.ObjectStoreViews;
using System.Collections.Generic;
using System;
using System.Data;

namespace Sage.Web.Services.DataViews
{
	public class SupplierPurchaseOrdersLinesDataView : DataView
	{
		#region Static Consts
		/// <summary>
		/// This field list resource is shared by name with the purchase order lines layout, not
		/// named after this class.
		/// </summary>
		private static string _xmlFileName = "Sage.Web.Services.DataViews.PurchaseOrderLinesDataView.FieldList.xml";
		private static string _customisationFileName = "Sage.Web.Services.DataViews.SupplierPurchaseOrderLinesDataView.Customisations.xml";

		/// <summary>
		/// An array of fields which make up the dataview.
		/// </summary>
		private static string[] _fields =
{
				"DocumentNo",
				"PrintSequenceNumber",
				"ItemCode",
				"ItemDescription",
				"LineQuantity",
				"UnitBuyingPrice",
				"UnitDiscountPercent",
				"LineTaxValue",
				"TaxRate",
				"ReceiptReturnQuantity",
				"LineTotalValue",
				"LineType",
				"LineTypeID",
				"StockItemType",
				"StockItemTypeID",
				"POPOrderReturnID",
				"POPOrderReturnLineID",
				"ItemID",
				"SupplierID"	
			};

		/// <summary>
		/// The key columns of the order, line, item and supplier are left out of the partner
		/// prefix.
		/// </summary>
		private static string[] _excludePrefix =
{
 "ItemID",
 "SupplierID",
 "POPOrderReturnID",
 "POPOrderReturnLineID"};

		#endregion

		#region Public Consts
		/// <summary>
		/// The name of the dataview.
		/// </summary>
		public const string DATAVIEWNAME = "SuppPurchaseOrdersLinesView";
		#endregion

		#region Ctor

		/// <summary>
		/// Constructor - Defines joins for the dataview.
		/// </summary>
        public SupplierPurchaseOrdersLinesDataView()
        {
            List<Join> joins = new List<Join>();

            // Left join so lines with no standard item link are kept.
            joins.Add(
				new Join(
					objStoreClassesInfo.POPORDERRETURNLINE_BO_NAME, 
					objStoreClassesInfo.POPSTANDARDITEMLINK_BO_NAME, 
					objStoreClassesInfo.FIELD_POPORDERRETURNLINEID, 
					objStoreClassesInfo.FIELD_POPORDERRETURNLINEID) //Join for the Item table
					{Type = JoinType.LeftJoin}
				);

			// Inner join: lines whose tax code has no tax rate row are dropped.
			joins.Add(
				new Join(
					objStoreClassesInfo.POPORDERRETURNLINE_BO_NAME, 
					objStoreClassesInfo.SYSTAXRATE_BO_NAME, 
					objStoreClassesInfo.FIELD_TAXCODEID, 
					objStoreClassesInfo.FIELD_SYSTAXRATEID)//Join for the TaxRate table
					{Type = JoinType.InnerJoin}
				);

			joins.Add(
				new Join(
					objStoreClassesInfo.POPORDERRETURNLINE_BO_NAME, 
					objStoreClassesInfo.ORDERRETURNLINETYPE_BO_NAME,
					objStoreClassesInfo.FIELD_LINETYPEID, 
					objStoreClassesInfo.FIELD_ORDERRETURNLINETYPEID)//Join for the Item Type table
					{Type = JoinType.InnerJoin}
				);

			joins.Add(
				new Join(
					objStoreClassesInfo.POPORDERRETURNLINE_BO_NAME, 
					objStoreClassesInfo.STOCKITEMTYPE_BO_NAME, 
					objStoreClassesInfo.FIELD_STOCKITEMTYPEID, 
					objStoreClassesInfo.FIELD_STOCKITEMTYPEID)//Join for the Stock Item Type table
					{Type = JoinType.InnerJoin}
				);

			joins.Add(
				new Join(
					objStoreClassesInfo.POPORDERRETURNLINE_BO_NAME, 
					objStoreClassesInfo.POPORDERRETURN_BO_NAME,
					objStoreClassesInfo.FIELD_POPORDERRETURNID, 
					objStoreClassesInfo.FIELD_POPORDERRETURNID)//Join for the Order Return table
					{Type = JoinType.InnerJoin}
				);

			// Rows are typed as PurchaseOrderLinesView; this view adds no supplier joins of its
			// own.
			_dataObject = new ERPCollection<PurchaseOrderLinesView>(joins);
		
		}
		#endregion

		#region overridden Properties

		#region public
		/// <summary>
		/// Overrides the DataObject property. Returns the ERPCollection that is the is the dataview 
		/// </summary>
		protected override Sage.Common.DataAccess.ViewCollection DataObject
		{
			get { return _dataObject; }
		}
	
		/// <summary>
		/// Value to be used to exclude records from dataview
		/// </summary>
		public override string ExternalPrefix
		{
			// Must differ from the prefixes of other dataviews so their records stay apart.
			get { return "S200spool_"; }
		}

		/// <summary>
		/// The name of the Dataview.
		/// </summary>
		public override string Name
		{
			get { return DATAVIEWNAME; }
		}

		/// <summary>
		/// ForeignID of the dataview
		/// </summary>
		public override string ForeignID
		{
			get
			{
				// Filters by foreign ID match on the supplier, so this view returns every order
				// line for a supplier, not one order.
				return objStoreClassesInfo.FIELD_SUPPLIERID;
			}
		}
		#endregion

		#region protected
		/// <summary>
		/// An array of field names to be used for the Dataview.
		/// </summary>
		protected override string[] Fields
		{
			get { return _fields; }
		}

		/// <summary>
		/// The XML filename for the dataview
		/// </summary>
		override protected string XMLFileName
		{
			get { return _xmlFileName; }
		}

		/// <summary>
		/// Returns a dictionary object containing a list of fields that are excluded for relationships
		/// </summary>
		public override Dictionary<string, object> ExcludePrefix
		{
			get 
			{
                // Add throws if the base dictionary already holds one of these names.
                Dictionary<string, object> exPref = base.ExcludePrefix;

                foreach (string s in _excludePrefix)
					exPref.Add(s, null);
                
                return exPref;
            }
		}

		/// <summary>
		/// File name for Customisation information
		/// </summary>
		override public string CustomisationFileName
		{
			get
			{
				return _customisationFileName;
			}
		}

		#endregion 

		#endregion

		#region Private Fields
		private ERPCollection<PurchaseOrderLinesView> _dataObject;
		#endregion
	}
}
