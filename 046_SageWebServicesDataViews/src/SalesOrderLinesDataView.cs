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
	public class SalesOrderLinesDataView : DataView
	{
		#region Static Consts
		/// <summary>
		/// The field list and customisation files are located by these resource names, so renaming
		/// the dataview class does not rename them.
		/// </summary>
		private static string _xmlFileName = "Sage.Web.Services.DataViews.SalesOrderLinesDataView.FieldList.xml";
		private static string _customisationFileName = "Sage.Web.Services.DataViews.SalesOrderLinesDataView.Customisations.xml";

		/// <summary>
		/// An array of fields which make up the dataview.
		/// </summary>
		private static string[] _fields =
{
				"PrintSequenceNumber",
				"ItemCode",
				"ItemDescription",
				"LineQuantity",
				"UnitSellingPrice",
				"UnitDiscountPercent",
				"LineTaxValue",
				"TaxCode",				
				"AllocatedQuantity", 
				"DespatchReceiptQuantity",
				"LineTotalValue",
				"POPOrder",
				"Complete",
				"LineType",
				"StockItemType",
				"LineTypeID",				
				"StockItemTypeID",
				"SOPOrderReturnID",
				"SOPOrderReturnLineID",
				"CustomerID",
				"ItemID",
				"CustomerDocumentNo",
				"DocumentNo",
				"PostCode",
				"CustomerAccountName"	

			};

		/// <summary>
		/// Field names added to the base ExcludePrefix set; the key columns of the order, line,
		/// item and customer are left without the partner prefix.
		/// </summary>
		private static string[] _excludePrefix =
{
 "ItemID",
 "CustomerID",
 "SOPOrderReturnID",
 "SOPOrderReturnLineID"};

		#endregion

		#region Public Consts
		/// <summary>
		/// The name of the dataview.
		/// </summary>
		public const string DATAVIEWNAME = "SalesOrderLinesDataView";
		#endregion

		#region Ctor

		/// <summary>
		/// Constructor - Defines joins for the dataview
		/// </summary>
        public SalesOrderLinesDataView()
        {

            // Joins all start from the order return line, except the customer account and location
            // joins, which hang off the order return joined just before them.
            List<Join> joins = new List<Join>();

            // Left join, so lines without a standard item link, such as free text or comment
            // lines, are still returned with empty item fields.
            joins.Add(
				new Join(
					objStoreClassesInfo.SOPORDERRETURNLINE_BO_NAME, 
					objStoreClassesInfo.SOPSTANDARDITEMLINK_BO_NAME, 
					"SOPOrderReturnLineID", 
					"SOPOrderReturnLineID") //Join for the Item table
					{Type = JoinType.LeftJoin}
				);

			// Inner join: a line whose tax code has no matching tax rate row is dropped from the
			// view.
			joins.Add(
				new Join(
					objStoreClassesInfo.SOPORDERRETURNLINE_BO_NAME, 
					objStoreClassesInfo.SYSTAXRATE_BO_NAME, 
					objStoreClassesInfo.FIELD_TAXCODEID, 
					objStoreClassesInfo.FIELD_SYSTAXRATEID)//Join for the TaxRate table
					{Type = JoinType.InnerJoin}
				);

			joins.Add(
				new Join(
					objStoreClassesInfo.SOPORDERRETURNLINE_BO_NAME, 
					objStoreClassesInfo.ORDERRETURNLINETYPE_BO_NAME,
					objStoreClassesInfo.FIELD_LINETYPEID, 
					objStoreClassesInfo.FIELD_ORDERRETURNLINETYPEID)//Join for the Item Type table
					{Type = JoinType.InnerJoin}
				);

			joins.Add(
				new Join(
					objStoreClassesInfo.SOPORDERRETURNLINE_BO_NAME, 
					objStoreClassesInfo.STOCKITEMTYPE_BO_NAME, 
					objStoreClassesInfo.FIELD_STOCKITEMTYPEID, 
					objStoreClassesInfo.FIELD_STOCKITEMTYPEID)//Join for the Stock Item Type table
					{Type = JoinType.InnerJoin}
				);

			// This join must come before the two customer joins, which read CustomerID from the
			// order return.
			joins.Add(
				new Join(
					objStoreClassesInfo.SOPORDERRETURNLINE_BO_NAME,
					objStoreClassesInfo.SOPORDERRETURN_BO_NAME,
					objStoreClassesInfo.FIELD_SOPORDERRETURNID,
					objStoreClassesInfo.FIELD_SOPORDERRETURNID)//Join for the Order Return table
					{ Type = JoinType.InnerJoin }
				);

            // Inner join, so orders whose customer has no account row are left out.
            joins.Add(
                new Join(
                    objStoreClassesInfo.SOPORDERRETURN_BO_NAME,
                    objStoreClassesInfo.SLCUSTOMERACCOUNT_BO_NAME,
                    objStoreClassesInfo.FIELD_CUSTOMERID,
                    objStoreClassesInfo.FIELD_SLCUSTOMERACCOUNTID)//Join for the CustomerAccount table
                    { Type = JoinType.InnerJoin }
                );

            // The location is matched on the customer account ID, so a customer with more than one
            // location row yields one output row per location for each order line.
            joins.Add(
                new Join(
                    objStoreClassesInfo.SOPORDERRETURN_BO_NAME,
                    objStoreClassesInfo.SLCUSTOMERLOCATION_BO_NAME,
                    objStoreClassesInfo.FIELD_CUSTOMERID,
                    objStoreClassesInfo.FIELD_SLCUSTOMERACCOUNTID)//Join for the SLCustomer Location
                    { Type = JoinType.InnerJoin }
                );

			_dataObject = new ERPCollection<SalesOrderLinesView>(joins);
		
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
			// Records carrying this prefix are treated as external and kept apart from those of
			// other dataviews; each view uses its own value.
			get { return "S200sool_"; }
		}

		/// <summary>
		/// The name of the Dataview.
		/// </summary>
		public override string Name
		{
			get { return SalesOrderLinesDataView.DATAVIEWNAME; }
			
		}

		/// <summary>
		/// ForeignID of the dataview
		/// </summary>
		public override string ForeignID
		{
			get
			{
				// Incoming filters on the order return ID are mapped to this name in ApplyFilters.
				return objStoreClassesInfo.FIELD_SOPORDERRETURNID;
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
                // Entries are added to the dictionary the base returns; if the base already holds
                // one of these names, Add throws an ArgumentException.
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

		#region Public Methods

		/// <summary>
		/// Overrides the ApplyFilters method.  Changes the  field foreign Id
		/// filter to the correct value so that records are filtered correctly.
		/// </summary>
		/// <param name="collection">The ViewCollection to which the filters are 
		/// to be applied.</param>
		/// <param name="filterBy">Titled filters for this view.</param>
		public override void ApplyFilters(ViewCollection collection, List<FilterBy> filterBy)
		{
			// A null list is rejected before any filter is renamed or handed to the base.
			if (filterBy == null)
			{
				throw new ArgumentNullException("filterBy");
			}

			// Filters are renamed in place, so the caller's FilterBy objects keep the new name
			// after the call.
			foreach (FilterBy filter in filterBy)
			{
				string filterName = filter.Name;

                //the soporderreturnid filter is renamed to the foreign id of the dataview
                if (filterName == objStoreClassesInfo.LOWERCASE_FIELD_SOPORDERRETURNID)
                {
                    filter.Name = ForeignID;
                }
			}
			// The base must run after the renaming so it sees the foreign ID name.
			base.ApplyFilters(collection, filterBy);
		}
		#endregion

		private ERPCollection<SalesOrderLinesView> _dataObject;

	}
}
