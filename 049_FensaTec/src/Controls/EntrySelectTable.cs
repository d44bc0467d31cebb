using System;
using FensaTec.Wrapper;
using FensaTec.HTML;
using Sage;

namespace FensaTec.Controls
{
	/// <summary>
	/// Class used to represent a table select entry.
	/// Use 1 Function to create:
	/// EntrySelectTable entry = new EntrySelectTable("NAMEFIELD");
	/// This will create a new select entry which is associated with the
	/// field, NAMEFIELD
	/// </summary>	
	public class EntrySelectTable : EntrySelect
	{

		/// <summary>
		/// Perform the basic set up of the object for the field that we want to 
		/// control.
		/// </summary>
		/// <param name="fieldName">Name of the field that we want to control.</param>
		public EntrySelectTable(string fieldName):base(fieldName,EntryTypes.SelectTable)
		{
		}
		/// <summary>
		/// Constructor used by the wrapper code to create an Select Entry from 
		/// an existing COM Entry Object.
		/// </summary>
		/// <param name="entry">Exising COM Entry object to "mold" this object to be.</param>
		internal EntrySelectTable(ICrmEntry entry):base(entry)
		{
		}


		#region Properties:- 
		/// <summary>
		/// Get or Set (only valid while UserObjects is set to true)
		/// Indicates whether the table select should show a list of the
		/// messages that have not been assigned to a user.
		/// </summary>
		public bool AllowUnassigned
		{
			// Reads and writes the COM AllowUnassigned flag. The property is documented as valid
			// only while UserObjects is true.
			get{return iEntrySelect.AllowUnassigned;}
			set{iEntrySelect.AllowUnassigned = value;}
		}	

		/// <summary>
		/// Get or Set the SQL Text that will be used to find the list of possible
		/// values for this entry.
		/// </summary>
		public string SearchSql
		{
			// The SQL text is passed to the COM entry as given, and that entry uses it to find the
			// possible values.
			get{return iEntrySelect.SearchSQL;}
			set{iEntrySelect.SearchSQL = value;}
		}		
		#endregion
	}
}
