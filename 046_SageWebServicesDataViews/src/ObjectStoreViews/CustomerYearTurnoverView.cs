using System;
using System.Data;
using Sage.Common.DataAccess;
using Sage.ObjectStore;
using Sage.ObjectStore.Builder;

namespace Sage.Web.Services.DataViews.ObjectStoreViews
{
	/// <summary>
	/// Turnover of a customer account per financial year, from SLCustomerYearValue joined to SYSFinancialYear.
	/// </summary>
	[PersistentObject(TableName = "SLCustomerYearValue")]
	public class CustomerYearTurnoverView : View
	{
		protected Field _oSLCustomerAccountID;
		protected Field _oStartDate;
		protected Field _oPeriodReference;
		protected Field _oYearDescription;
		protected Field _oInvoiceValueToDate;
		protected Field _oCreditNoteValueToDate;
		protected Field _oCashValueToDate;
		protected Field _oProfitValueToDate;
		protected Field _oInvoiceValueToDateInBase;
		protected Field _oCredNoteValueToDateInBase;
		protected Field _oCashValueToDateInBase;
		protected Field _oProfitValueToDateInBase;
		protected Field _oExchangeRateGainOrLoss;
		protected Field _oFinanceChargesApplied;

		[MetaDataField(TableName = "SLCustomerYearValue", FieldPropertyName = "_oSLCustomerAccountID", DbType = DbType.Int64)]
		public long SLCustomerAccountID
		{
			get { return _oSLCustomerAccountID.GetInt64(); }
		}

		[MetaDataField(TableName = "SYSFinancialYear", ColumnName = "FinancialYearStartDate", FieldPropertyName = "_oStartDate", DbType = DbType.DateTime)]
		public DateTime StartDate
		{
			get { return _oStartDate.GetDateTime(); }
		}

		[MetaDataField(TableName = "SYSFinancialYear", ColumnName = "YearRelativeToCurrentYear", FieldPropertyName = "_oPeriodReference", DbType = DbType.Int32)]
		public int PeriodReference
		{
			get { return _oPeriodReference.GetInt32(); }
		}

		[MetaDataField(TableName = "SYSFinancialYear", FieldPropertyName = "_oYearDescription", DbType = DbType.String)]
		public string YearDescription
		{
			get { return _oYearDescription.GetString(); }
		}

		[MetaDataField(TableName = "SLCustomerYearValue", ColumnName = "TotalInvoiceValueToDate", FieldPropertyName = "_oInvoiceValueToDate", DbType = DbType.Decimal)]
		public double InvoiceValueToDate
		{
			get { return _oInvoiceValueToDate.GetDouble(); }
		}

		[MetaDataField(TableName = "SLCustomerYearValue", ColumnName = "TotalCreditNoteValueToDate", FieldPropertyName = "_oCreditNoteValueToDate", DbType = DbType.Decimal)]
		public double CreditNoteValueToDate
		{
			get { return _oCreditNoteValueToDate.GetDouble(); }
		}

		[MetaDataField(TableName = "SLCustomerYearValue", ColumnName = "TotalCashValueToDate", FieldPropertyName = "_oCashValueToDate", DbType = DbType.Decimal)]
		public double CashValueToDate
		{
			get { return _oCashValueToDate.GetDouble(); }
		}

		[MetaDataField(TableName = "SLCustomerYearValue", ColumnName = "TotalProfitValueToDate", FieldPropertyName = "_oProfitValueToDate", DbType = DbType.Decimal)]
		public double ProfitValueToDate
		{
			get { return _oProfitValueToDate.GetDouble(); }
		}

		[MetaDataField(TableName = "SLCustomerYearValue", ColumnName = "TotalInvoiceValueToDateInBase", FieldPropertyName = "_oInvoiceValueToDateInBase", DbType = DbType.Decimal)]
		public double InvoiceValueToDateInBase
		{
			get { return _oInvoiceValueToDateInBase.GetDouble(); }
		}

		[MetaDataField(TableName = "SLCustomerYearValue", ColumnName = "TotalCredNoteValueToDateInBase", FieldPropertyName = "_oCredNoteValueToDateInBase", DbType = DbType.Decimal)]
		public double CredNoteValueToDateInBase
		{
			get { return _oCredNoteValueToDateInBase.GetDouble(); }
		}

		[MetaDataField(TableName = "SLCustomerYearValue", ColumnName = "TotalCashValueToDateInBase", FieldPropertyName = "_oCashValueToDateInBase", DbType = DbType.Decimal)]
		public double CashValueToDateInBase
		{
			get { return _oCashValueToDateInBase.GetDouble(); }
		}

		[MetaDataField(TableName = "SLCustomerYearValue", ColumnName = "TotalProfitValueToDateInBase", FieldPropertyName = "_oProfitValueToDateInBase", DbType = DbType.Decimal)]
		public double ProfitValueToDateInBase
		{
			get { return _oProfitValueToDateInBase.GetDouble(); }
		}

		[MetaDataField(TableName = "SLCustomerYearValue", FieldPropertyName = "_oExchangeRateGainOrLoss", DbType = DbType.Decimal)]
		public double ExchangeRateGainOrLoss
		{
			get { return _oExchangeRateGainOrLoss.GetDouble(); }
		}

		[MetaDataField(TableName = "SLCustomerYearValue", ColumnName = "TotalFinanceChargesApplied", FieldPropertyName = "_oFinanceChargesApplied", DbType = DbType.Decimal)]
		public double FinanceChargesApplied
		{
			get { return _oFinanceChargesApplied.GetDouble(); }
		}
	}
}
