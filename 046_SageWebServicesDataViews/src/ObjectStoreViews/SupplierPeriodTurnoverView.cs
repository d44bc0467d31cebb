/*
 * Exposes read-only totals from the PLSupplierPeriodValue table alongside the supplier account
 * number and key from PLSupplierAccount and the period reference and dates from PLAnalysisPeriod.
 * Each property unwraps one protected Field, found through its MetaDataField attribute's
 * FieldPropertyName string. The money columns are declared as DbType.Decimal but returned as
 * double through GetDouble. Most total properties drop the Total prefix of their columns, while
 * the FIELD_ constants keep it. For those values, the constants therefore name columns rather than
 * properties.
 */
using System;
using System.Data;
using System.Xml.Serialization;
using Sage.Common.DataAccess;
using Sage.ObjectStore;
using Sage.ObjectStore.Builder;
using Sage.Web.Services.Framework;

namespace Sage.Web.Services.DataViews.ObjectStoreViews
{
	/// <summary>
	/// Sage.Web.Services.DataViews.ObjectStoreViews.SupplierPeriodTurnoverView
	/// </summary>
	[PersistentObject(TableName = "PLSupplierPeriodValue")]
	public class SupplierPeriodTurnoverView : View
	{	
		//field name Constants
		public const string FIELD_SUPPLIERACCOUNTNUMBER = "SupplierAccountNumber";
		public const string FIELD_PLSUPPLIERACCOUNTID = "PLSupplierAccountID";
		public const string FIELD_PERIODREFERENCE = "PeriodReference";
		public const string FIELD_STARTDATE = "StartDate";
		public const string FIELD_ENDDATE = "EndDate";
		/// <summary>
		/// These constants keep the column's Total prefix, for example "TotalInvoiceValueToDate",
		/// while the matching property is InvoiceValueToDate.
		/// </summary>
		public const string FIELD_TOTALINVOICEVALUETODATE = "TotalInvoiceValueToDate";
		public const string FIELD_TOTALCREDITNOTEVALUETODATE = "TotalCreditNoteValueToDate";
		public const string FIELD_TOTALCASHVALUETODATE = "TotalCashValueToDate";
		public const string FIELD_TOTALPROFITVALUETODATE = "TotalProfitValueToDate";
		public const string FIELD_TOTALINVOICEVALUETODATEINBASE = "TotalInvoiceValueToDateInBase";
		/// <summary>
		/// FIELD_TOTALCREDNODEVALUETODATEINBASE holds "TotalCredNoteValueToDateInBase", the column
		/// read by the CredNoteValueToDateInBase property.
		/// </summary>
		public const string FIELD_TOTALCREDNODEVALUETODATEINBASE = "TotalCredNoteValueToDateInBase";
		public const string FIELD_TOTALCASHVALUETODATEINBASE = "TotalCashValueToDateInBase";
		public const string FIELD_TOTALPROFITVALUETODATEINBASE = "TotalProfitValueToDateInBase";		
		public const string FIELD_EXCHANGERATEGAINORLOSS = "ExchangeRateGainOrLoss";
		public const string FIELD_TOTALFINANCECHARGESAPPLIED = "TotalFinanceChargesApplied";
		/// <summary>
		/// Key of the PLSupplierPeriodValue row itself, as opposed to the supplier key in
		/// FIELD_PLSUPPLIERACCOUNTID.
		/// </summary>
		public const string FIELD_PLSUPPLIERPERIODVALUEID = "PLSupplierPeriodValueID";

		//internal Fields objects
		protected Field _oSupplierAccountNumber;
		/// <summary>
		/// Every field below is read only through its property and tied to it by the
		/// FieldPropertyName string, so renaming one means changing both the field and that string.
		/// </summary>
		protected Field _oPLSupplierAccountID;
		protected Field _oPeriodReference;
		protected Field _oStartDate;
		protected Field _oEndDate;
		protected Field _oTotalInvoiceValueToDate;
		protected Field _oTotalCreditNoteValueToDate;
		protected Field _oTotalCashValueToDate;
		protected Field _oTotalProfitValueToDate;
		protected Field _oTotalInvoiceValueToDateInBase;
		protected Field _oTotalCredNoteValueToDateInBase;
		protected Field _oTotalCashValueToDateInBase;
		protected Field _oTotalProfitValueToDateInBase;		
		/// <summary>
		/// Unlike the other money fields, this one has no Total prefix, matching both its property
		/// and its constant.
		/// </summary>
		protected Field _oExchangeRateGainOrLoss;
		protected Field _oTotalFinanceChargesApplied;	
		protected Field _oPLSupplierPeriodValueID;	

		//Properties
		/// <summary>
		/// SupplierAccountNumber
		/// </summary>
		[MetaDataField(TableName = "PLSupplierAccount", FieldPropertyName = "_oSupplierAccountNumber", DbType = DbType.String, IsIndexed = true, IsUnique = false)]
		public string SupplierAccountNumber
		{
			get
			{
				// Comes from PLSupplierAccount rather than PLSupplierPeriodValue, and its
				// attribute gives no ColumnName, unlike the totals below.
				return _oSupplierAccountNumber.GetString();
			}
		}
		
		/// <summary>
		/// PLSupplierAccountID
		/// </summary>
		[MetaDataField(TableName = "PLSupplierAccount", FieldPropertyName = "_oPLSupplierAccountID", DbType = DbType.Int64, IsIndexed = true, IsUnique = true)]
		public long PLSupplierAccountID
		{
			get
			{
				// The attribute marks this supplier key as indexed and unique; GetInt64 returns it
				// as a long.
				return _oPLSupplierAccountID.GetInt64();
			}
		}
		
		/// <summary>
		/// PeriodReference
		/// </summary>
		[MetaDataField(TableName = "PLAnalysisPeriod", FieldPropertyName = "_oPeriodReference", DbType = DbType.String, IsIndexed = true, IsUnique = false)]
		public string PeriodReference
		{
			get
			{
				// PeriodReference, StartDate and EndDate all come from PLAnalysisPeriod, and none
				// of their attributes gives a ColumnName.
				return _oPeriodReference.GetString();
			}
		}
		
		/// <summary>
		/// StartDate
		/// </summary>
		[MetaDataField(TableName = "PLAnalysisPeriod", FieldPropertyName = "_oStartDate", DbType = DbType.DateTime, IsIndexed = false, IsUnique = false)]
		public DateTime StartDate
		{
			get
			{
				return _oStartDate.GetDateTime();
			}
		}
		
		/// <summary>
		/// EndDate
		/// </summary>
		[MetaDataField(TableName = "PLAnalysisPeriod", FieldPropertyName = "_oEndDate", DbType = DbType.DateTime, IsIndexed = false, IsUnique = false)]
		public DateTime EndDate
		{
			get
			{
				return _oEndDate.GetDateTime();
			}
		}		
		
		/// <summary>
		/// CreditNoteValueToDate
		/// </summary>
		[MetaDataField(TableName = "PLSupplierPeriodValue", ColumnName = "TotalCreditNoteValueToDate", FieldPropertyName = "_oTotalCreditNoteValueToDate", DbType = DbType.Decimal, IsIndexed = false, IsUnique = false)]
		public double CreditNoteValueToDate
		{
			get
			{
				// The column is declared Decimal but returned as double, so a stored 0.1 comes
				// back as the nearest binary double. Changing the return type to decimal would
				// change what every caller receives.
				return _oTotalCreditNoteValueToDate.GetDouble();
			}
		}
		
		/// <summary>
		/// InvoiceValueToDate
		/// </summary>
		[MetaDataField(TableName = "PLSupplierPeriodValue", ColumnName = "TotalInvoiceValueToDate", FieldPropertyName = "_oTotalInvoiceValueToDate", DbType = DbType.Decimal, IsIndexed = false, IsUnique = false)]
		public double InvoiceValueToDate
		{
			get
			{
				// Reads the TotalInvoiceValueToDate column; the property name drops the Total
				// prefix while the constant keeps it.
				return _oTotalInvoiceValueToDate.GetDouble();
			}
		}
		
		/// <summary>
		/// CashValueToDate
		/// </summary>
		[MetaDataField(TableName = "PLSupplierPeriodValue", ColumnName = "TotalCashValueToDate", FieldPropertyName = "_oTotalCashValueToDate", DbType = DbType.Decimal, IsIndexed = false, IsUnique = false)]
		public double CashValueToDate
		{
			get
			{
				return _oTotalCashValueToDate.GetDouble();
			}
		}
		
		/// <summary>
		/// ProfitValueToDate
		/// </summary>
		[MetaDataField(TableName = "PLSupplierPeriodValue", ColumnName = "TotalProfitValueToDate", FieldPropertyName = "_oTotalProfitValueToDate", DbType = DbType.Decimal, IsIndexed = false, IsUnique = false)]
		public double ProfitValueToDate
		{
			get
			{
				// Reads TotalProfitValueToDate; like the other totals it is converted from Decimal
				// to double by GetDouble.
				return _oTotalProfitValueToDate.GetDouble();
			}
		}
		
		/// <summary>
		/// InvoiceValueToDateInBase
		/// </summary>
		[MetaDataField(TableName = "PLSupplierPeriodValue", ColumnName = "TotalInvoiceValueToDateInBase", FieldPropertyName = "_oTotalInvoiceValueToDateInBase", DbType = DbType.Decimal, IsIndexed = false, IsUnique = false)]
		public double InvoiceValueToDateInBase
		{
			get
			{
				// The InBase properties read columns with the same name plus a leading Total, for
				// example TotalInvoiceValueToDateInBase behind InvoiceValueToDateInBase.
				return _oTotalInvoiceValueToDateInBase.GetDouble();
			}
		}
		
		/// <summary>
		/// CredNoteValueToDateInBase
		/// </summary>
		[MetaDataField(TableName = "PLSupplierPeriodValue", ColumnName = "TotalCredNoteValueToDateInBase", FieldPropertyName = "_oTotalCredNoteValueToDateInBase", DbType = DbType.Decimal, IsIndexed = false, IsUnique = false)]
		public double CredNoteValueToDateInBase
		{
			get
			{
				// Backed by _oTotalCredNoteValueToDateInBase, which uses "CredNote" where the
				// non-InBase field uses "CreditNote", so the two names are not interchangeable.
				return _oTotalCredNoteValueToDateInBase.GetDouble();
			}
		}
		
		/// <summary>
		/// CashValueToDateInBase
		/// </summary>
		[MetaDataField(TableName = "PLSupplierPeriodValue", ColumnName = "TotalCashValueToDateInBase", FieldPropertyName = "_oTotalCashValueToDateInBase", DbType = DbType.Decimal, IsIndexed = false, IsUnique = false)]
		public double CashValueToDateInBase
		{
			get
			{
				return _oTotalCashValueToDateInBase.GetDouble();
			}
		}
		
		/// <summary>
		/// ProfitValueToDateInBase
		/// </summary>
		[MetaDataField(TableName = "PLSupplierPeriodValue", ColumnName = "TotalProfitValueToDateInBase", FieldPropertyName = "_oTotalProfitValueToDateInBase", DbType = DbType.Decimal, IsIndexed = false, IsUnique = false)]
		public double ProfitValueToDateInBase
		{
			get
			{
				return _oTotalProfitValueToDateInBase.GetDouble();
			}
		}		

		/// <summary>
		/// ExchangeRateGainOrLoss
		/// </summary>
		[MetaDataField(TableName = "PLSupplierPeriodValue", FieldPropertyName = "_oExchangeRateGainOrLoss", DbType = DbType.Decimal, IsIndexed = false, IsUnique = false)]
		public double ExchangeRateGainOrLoss
		{
			get
			{
				// Its attribute gives no ColumnName, unlike the other PLSupplierPeriodValue money
				// properties.
				return _oExchangeRateGainOrLoss.GetDouble();
			}
		}
		
		/// <summary>
		/// FinanceChargesApplied
		/// </summary>
		[MetaDataField(TableName = "PLSupplierPeriodValue", ColumnName = "TotalFinanceChargesApplied", FieldPropertyName = "_oTotalFinanceChargesApplied", DbType = DbType.Decimal, IsIndexed = false, IsUnique = false)]
		public double FinanceChargesApplied
		{
			get
			{
				// Reads the TotalFinanceChargesApplied column; the property drops the Total prefix
				// while FIELD_TOTALFINANCECHARGESAPPLIED keeps it.
				return _oTotalFinanceChargesApplied.GetDouble();
			}
		}
		
		/// <summary>
		/// PLSupplierPeriodValueID
		/// </summary>
		[MetaDataField(TableName = "PLSupplierPeriodValue", FieldPropertyName = "_oPLSupplierPeriodValueID", DbType = DbType.Int64, IsIndexed = false, IsUnique = false)]
		public long PLSupplierPeriodValueID
		{
			get
			{
				// Read from PLSupplierPeriodValue as a long through GetInt64; its attribute gives
				// no ColumnName.
				return _oPLSupplierPeriodValueID.GetInt64();
			}
		}		
	}
}
