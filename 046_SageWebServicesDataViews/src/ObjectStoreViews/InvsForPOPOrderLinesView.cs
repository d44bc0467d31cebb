using Sage.Common.DataAccess;										// For 'View'.
using Sage.ObjectStore;												// For 'Field'.
using Sage.ObjectStore.Builder;										// For 'MetaDataFieldAttribute',
																	// 'PersistentObjectAttribute'.
using System;														// For 'DateTime'.
using System.Data;													// For 'DbType'.

namespace Sage.Web.Services.DataViews.ObjectStoreViews
{
	/// <summary>
	/// Invoice and credit lines of purchase orders; one row per POPInvoiceCreditLine, linked to its
	/// order line by POPOrderReturnLineID.
	/// </summary>
	[PersistentObject(
        TableName = "POPInvoiceCreditLine"    
	)]
	public class InvsForPOPOrderLinesView : View
	{
		#region Consts
		/// <summary>
		/// A database field identifier for accessing POPInvoiceCreditLineID.
		/// </summary>
		public const string FIELD_POPINVOICECREDIT = "POPInvoiceCreditLineID";

		/// <summary>
		/// A database field identifier for accessing the POPOrderReturnLineID.
		/// </summary>
		public const string FIELD_POPORDERRETURNLINEID = "POPOrderReturnLineID";


		/// <summary>
		/// A database field identifier for accessing the POPInvoiceCreditType.
		/// </summary>
		public const string FIELD_POPINVOICECREDITYPE = "POPInvoiceCreditType";


		/// <summary>
		/// A database field identifier for accessing InvoiceCreditQuantity.
		/// </summary>
		public const string FIELD_INVOICECREDITQUANTITY = "InvoiceCreditQuantity";

		/// <summary>
		/// A database field identifier for accessing Qrder Receipt Quantity.
		/// </summary>
		public const string FIELD_RECEIPTRETURNQUANTITY = "ReceiptReturnQuantity";

		/// <summary>
		/// A database field identifier for accessing the invoice/credit date.
		/// </summary>
		public const string FIELD_INVOICECREDITDATE = "InvoiceCreditDate";

		/// <summary>
		/// A database field identifier for accessing unit price after discount.
		/// </summary>
		public const string FIELD_DISCOUNTEDUNITPRICE = "DiscountedUnitPrice";

		/// <summary>
		/// A database field identifier for accessing line tax value.
		/// </summary>
		public const string FIELD_LINETAXVALUE = "LineTaxValue";

		/// <summary>
		/// A database field identifier for accessing line total.
		/// </summary>
		public const string FIELD_LINETOTALVALUE	= "LineTotalValue";
		#endregion

		#region Fields
		/// <summary>
		/// Each field is filled through the FieldPropertyName string in the matching attribute
		/// below, so names must stay in step.
		/// </summary>
		protected Field _oPOPInvoiceCreditLineID;

		protected Field _oPOPOrderReturnLineID;

		/// <summary>
		/// Holds the Name column of POPInvoiceCreditType, not a column of the line table.
		/// </summary>
		protected Field _oPOPInvoiceCreditType;

		protected Field _oInvoiceCreditQuantity;

		protected Field _oReceiptReturnQuantity;

		protected Field _oInvoiceCreditDate;

		protected Field _oDiscountedUnitPrice;

		protected Field _oLineTaxValue;

		protected Field _oLineTotalValue;
		#endregion
	
		#region Properties
		/// <summary>
		/// Numeric invoice/credit line id.
		/// </summary>
		/// <remarks>
		/// ERPInt64 - unique id of this entry.
		/// </remarks>
		[MetaDataField(
			TableName = "POPInvoiceCreditLine",
			ColumnName = "POPInvoiceCreditLineID",
			FieldPropertyName = "_oPOPInvoiceCreditLineID",
			IsIndexed	= true,
			IsUnique	= true,
			DbType = DbType.Int64
		)]
		//---------------------------------------------------------------------
		public long POPInvoiceCreditLineID
		//---------------------------------------------------------------------
		{
			get
			{
				return _oPOPInvoiceCreditLineID.GetInt64();
			}
		}

        /// <summary>
        /// Numeric order return line id.
        /// </summary>
        /// <remarks>
        /// long POPOrderReturnLineID - order receipt line ID.
        /// </remarks>
        [MetaDataField(
            TableName = "POPInvoiceCreditLine",
            ColumnName = "POPOrderReturnLineID",
            FieldPropertyName = "_oPOPOrderReturnLineID",
            IsIndexed = false,
            IsUnique = false,
            DbType = DbType.Int64
        )]
        //---------------------------------------------------------------------
        public long POPOrderReturnLineID
        //---------------------------------------------------------------------
        {
            get
            {
                return _oPOPOrderReturnLineID.GetInt64();
            }
        }

		/// <summary>
		/// Line invoice/credit quantity.
		/// </summary>
		/// <remarks>
		/// ERPDecimal - invoice/credit line quantity..
		/// </remarks>
        [MetaDataField(
            TableName = "POPInvoiceCreditLine",
            ColumnName = "InvoiceCreditQuantity",
            FieldPropertyName = "_oInvoiceCreditQuantity",
            IsIndexed = false,
            IsUnique = false,
            DbType = DbType.Decimal)]
        public decimal InvoiceCreditQuantity
        {
            get
            {
                return _oInvoiceCreditQuantity.GetDecimal();
            }
        }

        //---------------------------------------------------------------------
        [MetaDataField(
            TableName = "POPInvoiceCreditLine",
            ColumnName = "ReceiptReturnQuantity",
            FieldPropertyName = "_oReceiptReturnQuantity",
            IsIndexed = false,
            IsUnique = false,
            DbType = DbType.Decimal)]
        public decimal ReceiptReturnQuantity
        //---------------------------------------------------------------------
        {
            get
            {
                return _oReceiptReturnQuantity.GetDecimal();
            }
        }

		/// <summary>
		/// Unit buying price after discount.
		/// </summary>
		/// <remarks>
		/// ERPDecimal - unit buying price after discount.
		/// </remarks>
		[MetaDataField(
			TableName = "POPInvoiceCreditLine",
            ColumnName = "DiscountedUnitPrice",
			FieldPropertyName = "_oDiscountedUnitPrice",
			IsIndexed = false,
			IsUnique = false, 
			DbType = DbType.Decimal
		)]
		//---------------------------------------------------------------------
		public decimal DiscountedUnitPrice
		//---------------------------------------------------------------------
		{
			get
			{
				return _oDiscountedUnitPrice.GetDecimal();
			}
		}

		/// <summary>
		/// Total value of the line.
		/// </summary>
		/// <remarks>
		/// ERPDecimal - total value of the line. Does not include tax.
		/// </remarks>
		[MetaDataField(
			TableName = "POPInvoiceCreditLine",
            ColumnName = "LineTotalValue",
			FieldPropertyName = "_oLineTotalValue",
			IsIndexed = false,
			IsUnique = false,
			DbType = DbType.Decimal
		)]
		//---------------------------------------------------------------------
		public decimal LineTotalValue
		//---------------------------------------------------------------------
		{
			get
			{
				return _oLineTotalValue.GetDecimal();
			}
		}	

		/// <summary>
		/// Total tax value for the line.
		/// </summary>
		/// <remarks>
		/// ERPDecimal - total tax value of the line.
		/// </remarks>
		[MetaDataField(
			TableName = "POPInvoiceCreditLine",
            ColumnName = "LineTaxValue",
			FieldPropertyName = "_oLineTaxValue",
			IsIndexed = false,
			IsUnique = false, 
			DbType = DbType.Decimal
		)]
		//---------------------------------------------------------------------
		public decimal LineTaxValue
		//---------------------------------------------------------------------
		{
			get
			{
				return _oLineTaxValue.GetDecimal();
			}
		}	

		/// <summary>
		/// Date of the line record.
		/// </summary>
		/// <remarks>
		/// ERPDateTime - Date piece of the record.
		/// </remarks>
        [MetaDataField(
            TableName = "POPInvoiceCreditLine",
            ColumnName = "InvoiceCreditDate",
            FieldPropertyName = "_oInvoiceCreditDate",
            IsIndexed = false,
            IsUnique = false,
            DbType = DbType.DateTime)]
        public DateTime InvoiceCreditDate
        {
            get
            {
                return _oInvoiceCreditDate.GetDateTime();
            }
        }

        /// <summary>
        /// Type of the invoice/credit
        /// </summary>
        /// <remarks>
        /// ERPString - invoice or credit
        /// </remarks>
        [MetaDataField(
            TableName = "POPInvoiceCreditType",
            ColumnName = "Name",
            FieldPropertyName = "_oPOPInvoiceCreditType",
            IsIndexed = false,
            IsUnique = false,
            DbType = DbType.String
        )]
        //---------------------------------------------------------------------
        public string POPInvoiceCreditType
        //---------------------------------------------------------------------
        {
            get
            {
                return _oPOPInvoiceCreditType.GetString();
            }
        }	

		#endregion
	}
}
