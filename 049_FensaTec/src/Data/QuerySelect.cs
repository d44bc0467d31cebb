using System;
using System.Runtime.InteropServices;
using FensaTec.Wrapper;

namespace FensaTec.Data
{
    /// <summary>
    /// Encapsulates the IeWareQuery object.
    /// </summary>
    public class QuerySelect
    {
        private IeWareQuery _querySelect;
        private string _sqlQuery;

        /// <summary>
        /// Default constructor.
        /// </summary>
        public QuerySelect()
        {
            //we want to initialise the query object
            _querySelect = CRMWrapper.ICrmWebPage.GetQuery();
        }

		internal QuerySelect( IeWareQuery ASetQuery )
        {
            _querySelect = ASetQuery;

            // Wraps a query created elsewhere; the finalizer still releases it.
            CRMWrapper.DebugOutput( "NET - QUERY SET UP" );
        }

        ~QuerySelect()
        {
            try
            {
				if( _querySelect != null )
					if (System.Runtime.InteropServices.Marshal.IsComObject(_querySelect)) System.Runtime.InteropServices.Marshal.ReleaseComObject( ( Object ) _querySelect );
            }
            catch( Exception ex )
            {
				CRMWrapper.LogDotNetErrorMessage( "QuerySelect", "Destructor", ex.Message );
            }
        }

        /// <summary>
        /// Is there another row in the query.
        /// </summary>
        /// <returns>True or False</returns>
        public bool Eof()
        {
            return _querySelect.eof;
        }

        /// <summary>
        /// Return the value of the given field.
        /// </summary>
        /// <param name="fieldName">The field name.</param>
        /// <returns>Returns the field value.</returns>
        public string FieldValue( string fieldName )
        {
            // the object could be null, then object.toString will generate an exception.

            object tmp = _querySelect.FieldValue[fieldName];

            // A null value becomes an empty string, so callers cannot tell NULL from an empty
            // field.
            if( tmp == null )
                return "";

            return tmp.ToString(  );
		}

		/// <summary>Return the value of the given field.</summary>
		/// <param name="fieldName">The field name.</param>
		/// <returns>Returns the field value date.</returns>
		public DateTime FieldValueAsDate( string fieldName )
		{			
			// a false date value is returned as 30/12 etc. so check this
			DateTime dt;
			
			// The COM side returns 30/12/1899 for an empty date. It is mapped to the OLE
			// automation zero date, which is the same instant, so empty and real dates are still
			// alike for callers.
			if( _querySelect.FieldValue[fieldName].ToString() == "30/12/1899 00:00:00" )
			{
				double doubledate = 0;
				dt = System.DateTime.FromOADate(doubledate);
			}
			else
				dt = Convert.ToDateTime(_querySelect.FieldValue[fieldName].ToString());

			return dt;
		}

		/// <summary>Move to the next record.</summary>
		public void Next()
		{

			_querySelect.Next();

		}

        /// <summary>Sets the SQL command string.</summary>
        public string SQLCommand
        {
            get
            {
                return _sqlQuery;
            }
            set
            {
                // The text is pushed to the COM query at once; the stored copy only guards the
                // execute calls against a null command.
                _sqlQuery = value;
                _querySelect.SQL = _sqlQuery;
            }
        }

        /// <summary>
        /// Executes non SELECT SQL commands
        /// </summary>
        /// <returns>Returns the rows affected.</returns>
        public int ExecuteNonQuery()
        {
            // Throws only if SQLCommand was never set; an empty string is still executed.
            if( _sqlQuery != null )
                return _querySelect.ExecSql();
            else
                throw new Exception( "The property SQLCommand is null" );
        }

        /// <summary>Executes SELECT SQL commands only.</summary>
        public void ExecuteReader()
        {
            if( _sqlQuery != null )
                _querySelect.SelectSql();
            else
                throw new Exception( "The property SQLCommand is null" );
        }

        /// <summary>Execute a SELECT Sql statement.</summary>
        /// <param name="sql">SQL SELECT statment.</param>
        [Obsolete( "Use the property SQLCommand and the method ExecuteReader" )]
        public void SelectSql( string sql )
        {
            this.SQLCommand = sql;
            this.ExecuteReader();
        }

        internal IeWareQuery GetInternalQuery()
        {
            return _querySelect;
        }
    }
}
