using System.Data;
using System.Collections;

namespace AlteRo
{
	/// <summary>
	/// This class represents the style of a column in the report. 
	/// Required are the name of the column and the value for the column.
	/// The name of the column is used as the header of the column and if the child defines 
	/// some or all of the rest of the column header style then the children column will
	/// over-ride the column_header definitions.
	/// </summary>
	public class IARSColumnStyle : IARSCellStyle
	{
		/// <summary>
		/// A column style is a cell style plus the data binding and the report roles. A column can
		/// be paged, grouped and used as a parameter at the same time.
		/// </summary>
		string		_name;			// Name of the column
		string		_value;			// Column name (standard syntax defined in the IA schema)
		DataColumn	_dataColumn;	// Reference to the datacolumn this column will use

		string		_sourceColumn;	// Name of column in table returning value
		string		_sourceTable;	// Name of table in SQL used in the statement

		bool		_paged;			// Will this column have paging logic applied to it?
		bool		_grouped;		// Will this column have grouping logic applied to it?

		bool		_paramed;		// Is this column to be used as a parameter?
		bool		_paramValuesFromQuery;	// Are the valid values to be obtained from a query?
		ArrayList	_validValuesList;		// The list of valid parameter values.

		string		_paramQuery;			// The SQL statement to use to obtain valid parameters.

		/// <summary>
		/// Name of the column. This is used for the column header if no column header
		/// style is given.
		/// </summary>
		public string Name
		{
			get
			{
				return _name;
			}
			set
			{
				_name = value;
			}
		}

		/// <summary>
		/// Name of the value to associate this column with. This is a reference
		/// to the value that the column will hold.
		/// </summary>
		public string Value
		{
			get
			{
				return _value;
			}
			set
			{
				_value = value;
			}
		}
		
		/// <summary>
		/// Reference to the DataColumn of the table that will be used as the column.
		/// This is populated by the report generator.
		/// </summary>
		public DataColumn TableColumn
		{
			get
			{
				return _dataColumn;
			}
			set
			{
				_dataColumn = value;
			}
		}

		/// <summary>
		/// Column in source table to obtain value
		/// </summary>
		public string SourceColumn
		{
			get
			{
				return _sourceColumn;
			}
			set
			{
				_sourceColumn = value;
			}
		}

		/// <summary>
		/// Source table to use in SELECT statement.
		/// </summary>
		public string SourceTable
		{
			get
			{
				return _sourceTable;
			}
			set
			{
				_sourceTable = value;
			}
		}

		/// <summary>
		/// Is the column to be used for paging purposes?
		/// </summary>
		public bool IsPage
		{
			get
			{
				return _paged;
			}
			set
			{
				_paged = value;
			}
		}

		/// <summary>
		/// Is the column to be used for grouping purposes.
		/// </summary>
		public bool IsGroup
		{
			get
			{
				return _grouped;
			}
			set
			{
				_grouped = value;
			}
		}
		
		/// <summary>
		/// Is the column to be used as a parameter?
		/// </summary>
		public bool IsParam
		{
			get
			{
				return _paramed;
			}
			set
			{
				_paramed = value;
			}
		}

		/// <summary>
		/// Are the valid values to be obtained from a SQL query?
		/// </summary>
		public bool IsParamValuesFromQuery
		{
			get
			{
				return _paramValuesFromQuery;
			}
			set
			{
				_paramValuesFromQuery = value;
			}
		}

		public bool HasValidValues
		{
			get
			{
				// A list set from an empty string has no entries and counts as having no valid
				// values.
				return _validValuesList!=null && _validValuesList.Count>0;
			}
		}

		public string[] ValidValuesList
		{
			get
			{
				// Returns null, not an empty array, when there are no values.
				if (_validValuesList==null || _validValuesList.Count==0)
					return null;
				return (string[])_validValuesList.ToArray(typeof(string));
			}
		}
		
		/// <summary>
		/// Set list of valid values into this parameter.
		/// The value contains return separated list of values
		/// </summary>
		public string SetValidValuesList
		{
			set
			{
				// Null clears the list. Any other string replaces it with one entry per line. CR,
				// LF and CRLF all split lines, and a trailing newline adds no empty entry.
				if (value == null)
					_validValuesList = null;
				else
				{
					_validValuesList = new ArrayList();
					System.IO.StringReader s = new System.IO.StringReader(value);
					string l;
					while ((l=s.ReadLine())!=null)
						_validValuesList.Add(l);
					s.Close();
				}
			}
		}
		
		/// <summary>
		/// SQL statement to be used obtain the list of valid values for the parameter.
		/// If this property is not defined and the property IsParamValuesFromQuery is true
		/// then a statement is generated from the source column and source table.
		/// </summary>
		public string ParamValuesQuery
		{
			get
			{
				// Null unless IsParamValuesFromQuery is set. An explicitly set non-empty query
				// takes priority over the generated one.
				if (this.IsParamValuesFromQuery)
				{
					// The generated statement puts SourceColumn and SourceTable into the text
					// unquoted, so both must already be valid SQL identifiers. Null values appear
					// as empty text.
					if (_paramQuery!=null && _paramQuery.Length>0)
						return _paramQuery;
					else
						return "SELECT DISTINCT " +_sourceColumn +" FROM " + _sourceTable + " WHERE NOT " + _sourceColumn + " = ''";
				}
				else
					return null;
			}
			set
			{
				_paramQuery = value;
			}
		}
		
		internal IARSColumnStyle Clone()
		{
			// Shallow copy: the Font, the DataColumn and the valid-values ArrayList are shared
			// with the original.
			return (IARSColumnStyle)this.MemberwiseClone();
		}
	}
}
