/*
 * Exposes purchase order headers as a data view: the constructor left-outer-joins POPOrderReturn
 * to DocumentStatus on DocumentStatusID over a PurchaseOrdersView collection, and the inherited
 * FetchData filters, sorts and returns the columns in _fields. A filter named intforeignid is
 * turned into a SupplierID filter, which gives one supplier's orders.
 */
using System;
using System.Collections.Generic;
using Sage.ObjectStore;

namespace Sage.Web.Services.DataViews
{
	public class PurchaseOrdersDataView : Sage.Web.Services.DataViews.DataView
	{
		public const string DATAVIEWNAME = "PurchaseOrdersDataView";
		private ERPCollection<Sage.Web.Services.DataViews.ObjectStoreViews.PurchaseOrdersView> _dataObject;

		#region Constructor

		public PurchaseOrdersDataView()
		{
			#region Joins array initialisation
			List<global::Sage.ObjectStore.Join> Joins = new List<global::Sage.ObjectStore.Join>();
			Join item = new Join("POPOrderReturn", "DocumentStatus", "DocumentStatusID", "DocumentStatusID");
			item.Type = global::Sage.Common.Data.JoinType.LeftOuterJoin;
			
			Joins.Add(item);
			#endregion

			_dataObject = new ERPCollection<Sage.Web.Services.DataViews.ObjectStoreViews.PurchaseOrdersView>(Joins);
		}

		/// <summary>
		/// The resource names are built from the type's full name, e.g.
		/// Sage.Web.Services.DataViews.PurchaseOrdersDataView.FieldList.xml, so renaming the class
		/// or namespace changes which embedded resource GetSchema looks for.
		/// </summary>
		private static string _xmlFileName = typeof(Sage.Web.Services.DataViews.PurchaseOrdersDataView).FullName + ".FieldList.xml";
		private static string _customisationFileName = typeof(Sage.Web.Services.DataViews.PurchaseOrdersDataView).FullName + ".Customisations.xml";

		#endregion

		#region Fields

		private static string[] _fields = 
				{ "DocumentNumber", "DocumentDate", "DocumentStatus", "DocumentStatusID",
				"RequestedDeliveryDate", "SupplierDocumentNumber", "CreatedBy", "DocumentNetValue", "DocumentTaxValue", "DocumentGrossValue",
				"POPOrderReturnID","DocumentTypeID","SupplierID"};

		private static string[] _excludePrefix = new string[] { "POPOrderReturnID", "DocumentTypeID", "SupplierID" };

		#endregion

		#region Properties

		public override string Name
		{
			get
			{
				return Sage.Web.Services.DataViews.PurchaseOrdersDataView.DATAVIEWNAME;
			}
		}

		public override string ForeignID
		{
			get { 
			    return "SupplierID"; 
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
			    // GetSchema writes this value as a Prefix attribute on the schema's root element.
			    return "S200pooh_";
            }
		}

		public override Dictionary<string, object> ExcludePrefix
		{
			get
			{
				// A name listed twice in _excludePrefix would make this throw, since
				// Dictionary.Add rejects a duplicate key.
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
			get { return _customisationFileName;}
		}

		#endregion
	}
}
