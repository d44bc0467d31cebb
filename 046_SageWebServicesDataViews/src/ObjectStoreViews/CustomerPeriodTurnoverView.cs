using System;
using System.Data;
using Sage.Common.DataAccess;
using Sage.ObjectStore;
using Sage.ObjectStore.Builder;

namespace Sage.Web.Services.DataViews.ObjectStoreViews
{
	/// <summary>
	/// Turnover of a customer account per analysis period, from SLCustomerPeriodValue joined to SLCustomerAccount and SLAnalysisPeriod.
	/// </summary>
	[PersistentObject(TableName = "SLCustomerPeriodValue")]
	public class CustomerPeriodTurnoverView : View
	{
		protected Field _oCustomerAccountNumber;
		protected Field _oSLCustomerAccountID;
		protected Field _oPeriodReference;
		protected Field _oStartDate;
		protected Field _oEndDate;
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

		[MetaDataField(TableName = "SLCustomerAccount", FieldPropertyName = "_oCustomerAccountNumber", DbType = DbType.String)]
		public string CustomerAccountNumber
		{
			get { return _oCustomerAccountNumber.GetString(); }
		}

		[MetaDataField(TableName = "SLCustomerAccount", FieldPropertyName = "_oSLCustomerAccountID", DbType = DbType.Int64)]
		public long SLCustomerAccountID
		{
			get { return _oSLCustomerAccountID.GetInt64(); }
		}

		[MetaDataField(TableName = "SLAnalysisPeriod", FieldPropertyName = "_oPeriodReference", DbType = DbType.String)]
		public string PeriodReference
		{
			get { return _oPeriodReference.GetString(); }
		}

		[MetaDataField(TableName = "SLAnalysisPeriod", FieldPropertyName = "_oStartDate", DbType = DbType.DateTime)]
		public DateTime StartDate
		{
			get { return _oStartDate.GetDateTime(); }
		}

		[MetaDataField(TableName = "SLAnalysisPeriod", FieldPropertyName = "_oEndDate", DbType = DbType.DateTime)]
		public DateTime EndDate
		{
			get { return _oEndDate.GetDateTime(); }
		}

		[MetaDataField(TableName = "SLCustomerPeriodValue", ColumnName = "TotalInvoiceValueToDate", FieldPropertyName = "_oInvoiceValueToDate", DbType = DbType.Decimal)]
		public double InvoiceValueToDate
		{
			get { return _oInvoiceValueToDate.GetDouble(); }
		}

		[MetaDataField(TableName = "SLCustomerPeriodValue", ColumnName = "TotalCreditNoteValueToDate", FieldPropertyName = "_oCreditNoteValueToDate", DbType = DbType.Decimal)]
		public double CreditNoteValueToDate
		{
			get { return _oCreditNoteValueToDate.GetDouble(); }
		}

		[MetaDataField(TableName = "SLCustomerPeriodValue", ColumnName = "TotalCashValueToDate", FieldPropertyName = "_oCashValueToDate", DbType = DbType.Decimal)]
		public double CashValueToDate
		{
			get { return _oCashValueToDate.GetDouble(); }
		}

		[MetaDataField(TableName = "SLCustomerPeriodValue", ColumnName = "TotalProfitValueToDate", FieldPropertyName = "_oProfitValueToDate", DbType = DbType.Decimal)]
		public double ProfitValueToDate
		{
			get { return _oProfitValueToDate.GetDouble(); }
		}

		[MetaDataField(TableName = "SLCustomerPeriodValue", ColumnName = "TotalInvoiceValueToDateInBase", FieldPropertyName = "_oInvoiceValueToDateInBase", DbType = DbType.Decimal)]
		public double InvoiceValueToDateInBase
		{
			get { return _oInvoiceValueToDateInBase.GetDouble(); }
		}

		[MetaDataField(TableName = "SLCustomerPeriodValue", ColumnName = "TotalCredNoteValueToDateInBase", FieldPropertyName = "_oCredNoteValueToDateInBase", DbType = DbType.Decimal)]
		public double CredNoteValueToDateInBase
		{
			get { return _oCredNoteValueToDateInBase.GetDouble(); }
		}

		[MetaDataField(TableName = "SLCustomerPeriodValue", ColumnName = "TotalCashValueToDateInBase", FieldPropertyName = "_oCashValueToDateInBase", DbType = DbType.Decimal)]
		public double CashValueToDateInBase
		{
			get { return _oCashValueToDateInBase.GetDouble(); }
		}

		[MetaDataField(TableName = "SLCustomerPeriodValue", ColumnName = "TotalProfitValueToDateInBase", FieldPropertyName = "_oProfitValueToDateInBase", DbType = DbType.Decimal)]
		public double ProfitValueToDateInBase
		{
			get { return _oProfitValueToDateInBase.GetDouble(); }
		}

		[MetaDataField(TableName = "SLCustomerPeriodValue", FieldPropertyName = "_oExchangeRateGainOrLoss", DbType = DbType.Decimal)]
		public double ExchangeRateGainOrLoss
		{
			get { return _oExchangeRateGainOrLoss.GetDouble(); }
		}

		[MetaDataField(TableName = "SLCustomerPeriodValue", ColumnName = "TotalFinanceChargesApplied", FieldPropertyName = "_oFinanceChargesApplied", DbType = DbType.Decimal)]
		public double FinanceChargesApplied
		{
			get { return _oFinanceChargesApplied.GetDouble(); }
		}
	}
}
