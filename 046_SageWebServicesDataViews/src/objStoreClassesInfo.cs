namespace Sage.Web.Services.DataViews
{
	/// <summary>
	/// Names of the ERP tables and key columns that the order line data views join on.
	/// </summary>
	public static class objStoreClassesInfo
	{
		public const string SOPORDERRETURN_BO_NAME = "SOPOrderReturn";
		public const string SOPORDERRETURNLINE_BO_NAME = "SOPOrderReturnLine";
		public const string SOPSTANDARDITEMLINK_BO_NAME = "SOPStandardItemLink";
		public const string POPORDERRETURN_BO_NAME = "POPOrderReturn";
		public const string POPORDERRETURNLINE_BO_NAME = "POPOrderReturnLine";
		public const string POPSTANDARDITEMLINK_BO_NAME = "POPStandardItemLink";
		public const string SYSTAXRATE_BO_NAME = "SYSTaxRate";
		public const string ORDERRETURNLINETYPE_BO_NAME = "OrderReturnLineType";
		public const string STOCKITEMTYPE_BO_NAME = "StockItemType";
		public const string SLCUSTOMERACCOUNT_BO_NAME = "SLCustomerAccount";
		public const string SLCUSTOMERLOCATION_BO_NAME = "SLCustomerLocation";

		public const string FIELD_SOPORDERRETURNID = "SOPOrderReturnID";
		public const string LOWERCASE_FIELD_SOPORDERRETURNID = "soporderreturnid";
		public const string FIELD_POPORDERRETURNID = "POPOrderReturnID";
		public const string FIELD_POPORDERRETURNLINEID = "POPOrderReturnLineID";
		public const string FIELD_TAXCODEID = "TaxCodeID";
		public const string FIELD_SYSTAXRATEID = "SYSTaxRateID";
		public const string FIELD_LINETYPEID = "LineTypeID";
		public const string FIELD_ORDERRETURNLINETYPEID = "OrderReturnLineTypeID";
		public const string FIELD_STOCKITEMTYPEID = "StockItemTypeID";
		public const string FIELD_CUSTOMERID = "CustomerID";
		public const string FIELD_SLCUSTOMERACCOUNTID = "SLCustomerAccountID";
		public const string FIELD_SUPPLIERID = "SupplierID";
	}
}
