/*
 * Describes a read-only row for the object store rooted on SLCustomerAccount that also carries
 * columns from PCProjectItem, PCProjectItemStatus, BLContract, BLBill and BLBillLine, giving per
 * customer a project item, its contract figures and its bill line amounts. Each public property is
 * tied by a MetaDataField attribute to a table, a column and one protected Field, and its getter
 * converts that Field's value. TotalValue has no column; within this class it is set only in
 * AfterRead, by summing the bill line's net and tax values once a read completes.
 */
using System;
using Sage.ObjectStore;
using Sage.ObjectStore.Builder;

namespace Sage.Web.Services.DataViews.ObjectStoreViews
{
	/// <summary>
	/// SLCustomerAccount is the root table, while most properties below name other tables in their
	/// attributes.
	/// </summary>
	[PersistentObject(TableName = "SLCustomerAccount")]
	/// <summary>
	/// View class that maps fields from a variety of different business objects to be
    /// included in a dataview.
	/// </summary>
    public class CustomerProjectsView : Sage.Common.DataAccess.View
	{
		#region Constants
		/// <summary>
		/// A database field identifier for accessing customer account number.
		/// </summary>
		public const string FIELD_CUSTOMERACCOUNTNUMBER = "CustomerAccountNumber";

		/// <summary>
		/// A database field identifier for accessing the sl customer account ID.
		/// </summary>
		public const string FIELD_SLCUSTOMERACCOUNTID = "SLCustomerAccountID";

		/// <summary>
		/// Describes the project title
		/// </summary>
		public const string FIELD_PROJECTTITLE = "ProjectTitle";

		/// <summary>
		/// Describes the project code
		/// </summary>
		public const string FIELD_PROJECTCODE = "ProjectCode";

		/// <summary>
		/// Describes the project item type
		/// </summary>
		public const string FIELD_PCPROJECTITEMTYPEID = "PCProjectItemTypeID";

		/// <summary>
		/// Describes the project status
		/// </summary>
		public const string FIELD_PROJECTSTATUS = "ProjectStatus";

		/// <summary>
		/// Describes price quotes on project, if one exists
		/// </summary>
		public const string FIELD_PRICEQUOTED = "PriceQuoted";

		/// <summary>
		/// Describes project quantity, if any
		/// </summary>
		public const string FIELD_QUANTITY = "Quantity";

		/// <summary>
		/// Describes the billline description
		/// </summary>
		public const string FIELD_DESCRIPTION = "Description";

		/// <summary>
		/// Describes the project value excluding tax
		/// </summary>
		public const string FIELD_NETVALUEBILLED = "TotalNetValue";

		/// <summary>
		/// Displays the tax charged on the project
		/// </summary>
		public const string FIELD_TAXVALUEBILLED = "TotalTaxValue";

		/// <summary>
		/// Displays the total value of the billline
		/// </summary>
		public const string FIELD_TOTALVALUEBILLED = "TotalValue";

		/// <summary>
		/// Describes the bill number
		/// </summary>
		public const string FIELD_BILLNUMBER = "BillNumber";

		/// <summary>
		/// Describes the quantity of billing done on the project
		/// </summary>
		public const string FIELD_QUANTITYBILLED = "QuantityBilled";

		/// <summary>
		/// Describes the billable value
		/// </summary>
		public const string FIELD_BILLABLEVALUE = "BillableValue";

		/// <summary>
		/// Describes the outstanding billable value
		/// </summary>
		public const string FIELD_OUTSTANDINGTOBILL = "OutstandingToBill";
		#endregion

		#region Fields
		/// <summary>
		/// Describes the customer account number
		/// </summary>
        protected Field _oCustomerAccountNumber;

        /// <summary>
        /// These Fields hold the raw values; each is named by one attribute's FieldPropertyName,
        /// and _oTotalNetValue, _oTotalTaxValue and _oTotalValue are also used directly by
        /// AfterRead.
        /// </summary>
        protected Field _oSLCustomerAccountID;
        protected Field _oProjectTitle;
        protected Field _oProjectCode;
		protected Field _oPCProjectItemTypeID;
        protected Field _oProjectStatus;
        protected Field _oPriceQuoted;
        protected Field _oQuantity;
        protected Field _oDescription;
        protected Field _oTotalNetValue;
        protected Field _oTotalTaxValue;
        /// <summary>
        /// _oTotalValue has no column behind it; only AfterRead writes to it in this class.
        /// </summary>
        protected Field _oTotalValue;
        protected Field _oBillNumber;
        protected Field _oQuantityBilled;
        protected Field _oBillableValue;
        protected Field _oOutstandingToBill;
		#endregion

		#region protected methods
		/// <summary>
		/// Calculates the total value from the net and tax values once read.
		/// </summary>
		/// <param name="success">Indicating if the collection had been populated successfully.</param>
		protected override void AfterRead(bool success)
		{
			_oTotalValue.ValueRaw = Convert.ToDouble(_oTotalNetValue.ValueRaw) + Convert.ToDouble(_oTotalTaxValue.ValueRaw);
			// The total is stored before the base AfterRead runs, so whatever the base class does
			// on completing the read already sees TotalValue set.
			base.AfterRead(success);
		}
		#endregion

		#region Properties
		/// <summary>
		/// Gets CustomerAccountNumber 
		/// </summary>
        [MetaDataField(TableName = "SLCustomerAccount", FieldPropertyName = "_oCustomerAccountNumber", IsIndexed = true, IsUnique = true, DbType = System.Data.DbType.String)]
        public string CustomerAccountNumber
        {
            // No ColumnName is given for this attribute or the next, unlike the other mapped
            // properties; both are flagged indexed and unique.
            get
            {
                return _oCustomerAccountNumber.GetString();
            }
        }

        /// <summary>
        /// Gets ID
        /// </summary>
        [MetaDataField(TableName = "SLCustomerAccount", FieldPropertyName = "_oSLCustomerAccountID", IsIndexed = true, IsUnique = true, DbType = System.Data.DbType.Int64)]
        public string SLCustomerAccountID
        {
            get
            {
                return _oSLCustomerAccountID.GetString();
            }
        }

        /// <summary>
		/// Gets the project title.
		/// </summary>
		//---------------------------------------------------------------------
		[MetaDataField(
            TableName = "PCProjectItem",
            ColumnName = "Title",
            FieldPropertyName = "_oProjectTitle",
            IsIndexed = false,
            IsUnique = false,
            DbType = System.Data.DbType.String)]
        public string ProjectTitle
		//---------------------------------------------------------------------
		{
			// Reads PCProjectItem.Title; the property name differs from the column name, and
			// FIELD_PROJECTTITLE follows the property name.
			get
			{
                return _oProjectTitle.GetString();
			}
		}

        //---------------------------------------------------------------------
        [MetaDataField(
            TableName = "PCProjectItem",
            ColumnName = "Code",
            FieldPropertyName = "_oProjectCode",
            IsIndexed = false,
            IsUnique = false,
            DbType = System.Data.DbType.String)]
        public string ProjectCode
        //---------------------------------------------------------------------
        {
            // Reads PCProjectItem.Code; like ProjectTitle it is not declared unique, so several
            // rows may share one project code.
            get
            {
                return _oProjectCode.GetString();
            }
        }

		//---------------------------------------------------------------------
		[MetaDataField(
			TableName = "PCProjectItem",
			ColumnName = "PCProjectItemTypeID",
			FieldPropertyName = "_oPCProjectItemTypeID",
			IsIndexed = true,
			IsUnique = false,
			DbType = System.Data.DbType.Int64
			
		)]
		public long PCProjectItemTypeID
		//---------------------------------------------------------------------
		{
			// Indexed but not unique, so many project items, and so many rows, may carry the same
			// type id.
			get
			{
				return _oPCProjectItemTypeID.GetInt64();
			}
		}

        //---------------------------------------------------------------------
        [MetaDataField(
			TableName = "PCProjectItemStatus",
            ColumnName = "Description",
            FieldPropertyName = "_oProjectStatus",
            IsIndexed = false,
            IsUnique = false,
            DbType = System.Data.DbType.String
		)]
        public string ProjectStatus
        //---------------------------------------------------------------------
        {
            // Reads Description from PCProjectItemStatus; the Description property further down
            // reads a column of the same name from BLBillLine, and the TableName is what separates
            // them.
            get
            {
                return _oProjectStatus.GetString();
            }
        }

        //---------------------------------------------------------------------
        [MetaDataField(
			TableName = "BLContract",
            ColumnName = "PriceQuoted",
            FieldPropertyName = "_oPriceQuoted",
            IsIndexed = false,
            IsUnique = false,
            DbType = System.Data.DbType.Decimal
		)]
        public double PriceQuoted
        //---------------------------------------------------------------------
        {
            // The column is declared Decimal but the getter uses GetDouble, so the amount passes
            // through binary floating point; a value such as 0.10 comes back as the nearest double
            // rather than an exact decimal. The other BLContract and BLBillLine amounts here are
            // read the same way.
            get
            {
                return _oPriceQuoted.GetDouble();
            }
        }

        //---------------------------------------------------------------------
        [MetaDataField(
			TableName = "BLContract",
            ColumnName = "Quantity",
            FieldPropertyName = "_oQuantity",
            IsIndexed = false,
            IsUnique = false,
            DbType = System.Data.DbType.Decimal
		)]
        public double Quantity
        //---------------------------------------------------------------------
        {
            // Reads BLContract.Quantity; QuantityBilled further down reads the Quantity column of
            // BLBillLine instead, so the two differ by source table, contract versus bill line.
            get
            {
                return _oQuantity.GetDouble();
            }
        }

        //---------------------------------------------------------------------
        [MetaDataField(
			TableName = "BLBillLine",
            ColumnName = "Description",
            FieldPropertyName = "_oDescription",
            IsIndexed = false,
            IsUnique = false,
            DbType = System.Data.DbType.String
		)]
        public string Description
        //---------------------------------------------------------------------
        {
            get
            {
                return _oDescription.GetString();
            }
        }

        //---------------------------------------------------------------------
        [MetaDataField(
			TableName = "BLBillLine",
            ColumnName = "TotalNetValue",
            FieldPropertyName = "_oTotalNetValue",
            IsIndexed = false,
            IsUnique = false,
            DbType = System.Data.DbType.Decimal
		)]
        public double TotalNetValue
        //---------------------------------------------------------------------
        {
            // Besides this getter, AfterRead reads the raw value of _oTotalNetValue as one operand
            // of TotalValue.
            get
            {
                return _oTotalNetValue.GetDouble();
            }
        }

        //---------------------------------------------------------------------
        [MetaDataField(
			TableName = "BLBillLine",
            ColumnName = "TotalTaxValue",
            FieldPropertyName = "_oTotalTaxValue",
            IsIndexed = false,
            IsUnique = false,
            DbType = System.Data.DbType.Decimal
		)]
        public double TotalTaxValue
        //---------------------------------------------------------------------
        {
            // Second operand of the AfterRead sum, so changing its type or mapping changes
            // TotalValue as well.
            get
            {
                return _oTotalTaxValue.GetDouble();
            }
        }

        //---------------------------------------------------------------------
        [MetaDataField(
            FieldPropertyName = "_oTotalValue",
            DbType = System.Data.DbType.Decimal,
            IsTransient = true
        )]
        public double TotalValue
        //---------------------------------------------------------------------
        {
            // IsTransient with no TableName or ColumnName means this value is not mapped to a
            // column; it returns whatever AfterRead last stored, e.g. 117.5 for net 100.00 and tax
            // 17.50.
            get
            {
                return _oTotalValue.GetDouble();
            }
        }

        //---------------------------------------------------------------------
        [MetaDataField(
			TableName = "BLBill",
            ColumnName = "BillNumber",
            FieldPropertyName = "_oBillNumber",
            IsIndexed = true,
            IsUnique = true,
            DbType = System.Data.DbType.String
		)]
        public string BillNumber
        //---------------------------------------------------------------------
        {
            // BillNumber is flagged indexed and unique, the only such property drawn from the
            // billing tables.
            get
            {
                return _oBillNumber.GetString();
            }
        }

        //---------------------------------------------------------------------
        [MetaDataField(
			TableName = "BLBillLine",
            ColumnName = "Quantity",
            FieldPropertyName = "_oQuantityBilled",
            IsIndexed = false,
            IsUnique = false,
            DbType = System.Data.DbType.Decimal
		)]
        public double QuantityBilled
        //---------------------------------------------------------------------
        {
            // Reads the Quantity column of BLBillLine, exposed as QuantityBilled, which is also
            // the value of FIELD_QUANTITYBILLED.
            get
            {
                return _oQuantityBilled.GetDouble();
            }
        }

        //---------------------------------------------------------------------
        [MetaDataField(
			TableName = "BLContract",
            ColumnName = "BillableValue",
            FieldPropertyName = "_oBillableValue",
            IsIndexed = false,
            IsUnique = false,
            DbType = System.Data.DbType.Decimal
		)]
        public double BillableValue
        //---------------------------------------------------------------------
        {
            // BillableValue and OutstandingToBill are read straight from BLContract columns;
            // unlike TotalValue, neither is computed in this class.
            get
            {
                return _oBillableValue.GetDouble();
            }
        }

        //---------------------------------------------------------------------
        [MetaDataField(
			TableName = "BLContract",
            ColumnName = "OutstandingToBill",
            FieldPropertyName = "_oOutstandingToBill",
            IsIndexed = false,
            IsUnique = false,
            DbType = System.Data.DbType.Decimal
		)]
        public double OutstandingToBill
        //---------------------------------------------------------------------
        {
            // Read-only like every property here; there is no setter, so values change only
            // through the Fields, as AfterRead does for TotalValue.
            get
            {
                return _oOutstandingToBill.GetDouble();
            }
        }
		#endregion
	}
}
