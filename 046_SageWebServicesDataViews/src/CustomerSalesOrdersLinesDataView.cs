/*
 * Defines a data view of sales order lines that can be filtered by customer. The constructor
 * builds left joins from SOPOrderReturnLine to the item link, tax rate, line type, stock item type
 * and order header, and from the header to the customer account and location. It passes them to an
 * ERPCollection of SalesOrderLinesView. The overridden properties then give the DataView base the
 * view name, CustomerID as the foreign column, the field list, the XML resource names, an external
 * prefix and the names to add to the exclusion list. The static arrays are shared by every
 * instance, while each instance owns its own collection.
 */
using System;
using System.Collections.Generic;
using Sage.Common.Data;
using Sage.Common.DataAccess;
using Sage.ObjectStore;
using Sage.Web.Services.DataViews.ObjectStoreViews;


namespace Sage.Web.Services.DataViews
{
	public class CustomerSalesOrdersLinesDataView : DataView
	{
		#region Fields
		/// <summary>
		/// Public constant, so other code can use the same string that Name returns.
		/// </summary>
		public const string DATAVIEWNAME = "CustomerSalesOrdersLinesView";
        /// <summary>
        /// The field-list resource is named after SalesOrderLinesDataView, while the customisation
        /// resource on the next line is named after this class.
        /// </summary>
        private static string _xmlFileName = "Sage.Web.Services.DataViews.SalesOrderLinesDataView.FieldList.xml";
        private static string _customisationFileName = "Sage.Web.Services.DataViews.CustomerSalesOrderLinesDataView.Customisations.xml";

        /// <summary>
        /// Built once in the constructor and handed to the base through DataObject.
        /// </summary>
        private ERPCollection<SalesOrderLinesView> _dataObject;
		#endregion

        /// <summary>
        /// Names exposed by the view, returned as they are by Fields.
        /// </summary>
        private static string[] _fields = {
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
                                          "LineTypeID",
                                          "StockItemType",
                                          "StockItemTypeID",
                                          "SOPOrderReturnID",
                                          "SOPOrderReturnLineID",
                                          "ItemID",
                                          "CustomerID",
                                          "CustomerDocumentNo",
                                          "DocumentNo",
                                          "PostCode",
                                          "CustomerAccountName"
                                          };
        

        /// <summary>
        /// ID columns that the ExcludePrefix getter adds to the dictionary the base returns, each
        /// with a null value.
        /// </summary>
        private static string[] _excludePrefix = new[]
        {
             "ItemID", 
             "CustomerID",
             "SOPOrderReturnID", 
             "SOPOrderReturnLineID"
        };

        public CustomerSalesOrdersLinesDataView()
        {
            // All joins are left joins and keep order lines whose lookups are missing.
            List<Join> joins = new List<Join>()
                                   {
                                       new Join("SOPOrderReturnLine", "SOPStandardItemLink", "SOPOrderReturnLineID",
                                                "SOPOrderReturnLineID") { Type=JoinType.Left },
                                       new Join("SOPOrderReturnLine", "SYSTaxRate", "TaxCodeID",
                                                "SYSTaxRateID") { Type=JoinType.Left },
									   new Join("SOPOrderReturnLine", "OrderReturnLineType", "LineTypeID",
                                                "OrderReturnLineTypeID") { Type=JoinType.Left },
                                       new Join("SOPOrderReturnLine", "StockItemType", "StockItemTypeID",
                                                "StockItemTypeID") { Type=JoinType.Left },
                                        new Join("SOPOrderReturnLine", "SOPOrderReturn", "SOPOrderReturnID",
                                                "SOPOrderReturnID") { Type=JoinType.Left }
                                   };

            // Both customer joins start from SOPOrderReturn, which the last join in the list above
            // brings in, and match its CustomerID to SLCustomerAccountID.
            joins.Add(new Join("SOPOrderReturn", "SLCustomerAccount", "CustomerID", "SLCustomerAccountID") { Type = JoinType.Left });
            // The location is matched on the account ID, so an account with two matching location
            // rows gives each of its order lines twice.
            joins.Add(new Join("SOPOrderReturn", "SLCustomerLocation", "CustomerID", "SLCustomerAccountID") { Type = JoinType.Left });

			_dataObject = new ERPCollection<SalesOrderLinesView>(joins);
		}

		#region View Overrides
		public override string Name
		{
			get { return DATAVIEWNAME;}
		}

        public override string ForeignID
        {
            // CustomerID is the column the base uses as the foreign key; it also appears in
            // _fields and in _excludePrefix.
            get { return "CustomerID"; }
        }

		protected override ViewCollection DataObject
		{
			get { return _dataObject; }
		}

        protected override string[] Fields
        {
            // Returns the static array itself, not a copy, so a change made through it is seen by
            // every instance.
            get { return _fields; }
        }

        protected override string XMLFileName
        {
            get { return _xmlFileName; }
        }

        public override string ExternalPrefix
        {
            get { return "S200csool_"; }
        }

        public override Dictionary<string, object> ExcludePrefix
        {
            get
            {
                // Dictionary.Add throws ArgumentException on a key that is already present, so
                // none of these names may already be in the dictionary the base returns.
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
