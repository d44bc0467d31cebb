using System;
using System.Data;
using CommonExpressions = Sage.Common.Expressions;
using ObjectStore = Sage.ObjectStore;
using Builder = Sage.ObjectStore.Builder;

namespace Sage.Web.Services.DataViews.ObjectStoreViews
{
    #region SYSFinancialYearView
    [Builder.PersistentObject(TableName = "SYSFinancialYear")]
    public class SYSFinancialYearView : Sage.Common.DataAccess.View
    {
        #region Constants

        public const string FIELD_SYSFINANCIALYEARID = "SYSFinancialYearID";
        public const string FIELD_FINANCIALYEARSTARTDATE = "FinancialYearStartDate";
        public const string FIELD_YEARRELATIVETOCURRENTYEAR = "YearRelativeToCurrentYear";
        public const string FIELD_NUMBEROFPERIODSINYEAR = "NumberOfPeriodsInYear";
        #endregion

        #region Private Fields

        protected ObjectStore.Field _oSYSFinancialYearID;
        protected ObjectStore.Field _oFinancialYearStartDate;
        protected ObjectStore.Field _oYearRelativeToCurrentYear;
        protected ObjectStore.Field _oNumberOfPeriodsInYear;
        #endregion

        #region Public Properties

        /// <summary type="long" read="true" write="false">
        /// ,SYSFinancialYearID,System.Int64
        /// </summary>
        [Builder.MetaDataField(TableName = "SYSFinancialYear", FieldPropertyName = "_oSYSFinancialYearID", IsIndexed = false, IsUnique = false, DbType = System.Data.DbType.Int64)]
        public long SYSFinancialYearID
        {
            get
            {
                return _oSYSFinancialYearID.GetInt64();
            }
            // Fields should not be directly set.
        }
        
        /// <summary type="DateTime" read="true" write="false">
        /// ,FinancialYearStartDate,System.DateTime
        /// </summary>
        [Builder.MetaDataField(TableName = "SYSFinancialYear", FieldPropertyName = "_oFinancialYearStartDate", IsIndexed = false, IsUnique = false, DbType = System.Data.DbType.DateTime)]
        public DateTime FinancialYearStartDate
        {
            get
            {
                return _oFinancialYearStartDate.GetDateTime();
            }
            // Fields should not be directly set.
        }
        
        /// <summary type="int" read="true" write="false">
        /// ,YearRelativeToCurrentYear,System.Int32
        /// </summary>
        [Builder.MetaDataField(TableName = "SYSFinancialYear", FieldPropertyName = "_oYearRelativeToCurrentYear", IsIndexed = false, IsUnique = false, DbType = System.Data.DbType.Int32)]
        public int YearRelativeToCurrentYear
        {
            get
            {
                return _oYearRelativeToCurrentYear.GetInt32();
            }
            // Fields should not be directly set.
        }
        
        /// <summary type="short" read="true" write="false">
        /// ,NumberOfPeriodsInYear,System.Int16
        /// </summary>
        [Builder.MetaDataField(TableName = "SYSFinancialYear", FieldPropertyName = "_oNumberOfPeriodsInYear", IsIndexed = false, IsUnique = false, DbType = System.Data.DbType.Int16)]
        public short NumberOfPeriodsInYear
        {
            get
            {
                return _oNumberOfPeriodsInYear.GetInt16();
            }
            // Fields should not be directly set.
        }
        #endregion
    }
    #endregion
}
