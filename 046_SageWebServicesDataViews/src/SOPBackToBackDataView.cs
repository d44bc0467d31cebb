/*
 * Exposes back-to-back orders as a data view. Each purchase order line is linked to its purchase
 * order, its supplier account, the sales order line and sales order it serves, and its requested
 * delivery rows, all through left outer joins on a SOPBackToBackView collection. FetchData is
 * overridden to reshape the request before the base class runs the query: it drops the caller's
 * sorts and moves the first filter onto SOPOrderReturnID. The base then adds the filters, runs
 * Find and returns the columns in _fields.
 */
using System;
using System.Collections.Generic;
using Sage.ObjectStore;
using Sage.Web.Services.Framework;

namespace Sage.Web.Services.DataViews
{
	public class SOPBackToBackDataView : DataView
	{
		#region Constructor
		public SOPBackToBackDataView()
		{
            #region Joins array initialisation
            List<global::Sage.ObjectStore.Join> listJoins = new List<global::Sage.ObjectStore.Join>();
            Join joinPopOrderReturn = new Join("POPOrderReturnLine", "POPOrderReturn", "POPOrderReturnID", "POPOrderReturnID");
            joinPopOrderReturn.Type = global::Sage.Common.Data.JoinType.LeftOuterJoin;
            listJoins.Add(joinPopOrderReturn);
            // The supplier key is named SupplierID on the order but PLSupplierAccountID on the
            // account table, so the two join columns differ.
            Join joinPLSupplierAccount = new Join("POPOrderReturn", "PLSupplierAccount", "SupplierID", "PLSupplierAccountID");
            joinPLSupplierAccount.Type = global::Sage.Common.Data.JoinType.LeftOuterJoin;
            listJoins.Add(joinPLSupplierAccount);
            Join joinSOPOrderReturnLine = new Join("POPOrderReturnLine", "SOPOrderReturnLine", "POPOrderReturnLineID", "POPOrderReturnLineID");
            joinSOPOrderReturnLine.Type = global::Sage.Common.Data.JoinType.LeftOuterJoin;
            listJoins.Add(joinSOPOrderReturnLine);
            Join joinSOPOrderReturn = new Join("SOPOrderReturnLine", "SOPOrderReturn", "SOPOrderReturnID", "SOPOrderReturnID");
            joinSOPOrderReturn.Type = global::Sage.Common.Data.JoinType.LeftOuterJoin;
            listJoins.Add(joinSOPOrderReturn);
            // Joins on the line ID, left outer like the others.
            Join joinRequestedDeliveryDate = new Join("POPOrderReturnLine", "RequestedDeliveryDate", "POPOrderReturnLineID", "POPOrderReturnLineID");
            joinRequestedDeliveryDate.Type = global::Sage.Common.Data.JoinType.LeftOuterJoin;
            listJoins.Add(joinRequestedDeliveryDate);
            #endregion

            _dataObject = new ERPCollection<Sage.Web.Services.DataViews.ObjectStoreViews.SOPBackToBackView>(listJoins);
		}

		private static string _xmlFileName = "Sage.Web.Services.DataViews.OrderBackToBackDataView.FieldList.xml";
		private static string _customisationFileName = "Sage.Web.Services.DataViews.OrderBackToBackDataView.Customisations.xml";

		#endregion Constructor

		#region Fields
		public const string DATAVIEWNAME = "SOPBackToBackDataView";

		private ERPCollection<Sage.Web.Services.DataViews.ObjectStoreViews.SOPBackToBackView> _dataObject;

		/// <summary>
		/// These are the output column names; SOPOrderReturnID is also the filter key that
		/// FetchData sets.
		/// </summary>
		private static string[] _fields = new string[] { 
				"SOPOrderReturnID", "SOPDocumentNo", "SOPDocumentDate", "POPDocumentNo",
				"StockItemCode", "LineQuantity", "SupplierAccountName", "RequestedDelQty", "RequestedDelDate" 			
		};

		private static string[] _excludePrefix = new string[] { 
				"SOPOrderReturnID" 
		};
		#endregion

		#region Methods

		public override ERPDataList FetchData(List<OrderBy> orderBy, List<FilterBy> filterBy)
		{
			try
			{
				Logger.GetLogger().Debug(String.Format("({0}, {1})", orderBy, filterBy));

				// The sorts passed in are replaced by an empty list, so results come back in
				// whatever order Find yields.
				orderBy = new List<OrderBy>();
				// Renames the caller's first filter in place, keeping its operator and value; any
				// later filters pass through unchanged. A request of intforeignid = 42 thus
				// becomes SOPOrderReturnID = 42. A null list throws NullReferenceException and an
				// empty one throws ArgumentOutOfRangeException here, before the base null check
				// runs.
				filterBy[0].Name = "SOPOrderReturnID";
				return base.FetchData(orderBy, filterBy);
			}
			finally
			{
				// Runs whether or not the base call throws.
				Logger.GetLogger().Debug("Complete");
			}
		}

		#endregion

		#region Properties

		public override string Name
		{
			get
			{
				return Sage.Web.Services.DataViews.SOPBackToBackDataView.DATAVIEWNAME;
			}
		}

		public override string ForeignID
		{
			get
			{
				return "SOPOrderReturnID";
			}
		}

		protected override Sage.Common.DataAccess.ViewCollection DataObject
		{
            get { 
			    return _dataObject; 
			}
		}

		protected override string[] Fields
		{
            get { 
			    return _fields; 
			}
		}

		protected override string XMLFileName
		{
            get { 
			    return _xmlFileName; 
			}
		}

		public override string ExternalPrefix
		{
			get
			{
				return "s200sobb_";
			}
		}

		public override Dictionary<string, object> ExcludePrefix
		{
			get
			{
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
			get 
			{
				return _customisationFileName;
			}
		}

		#endregion
	}
}
