using System;
using FensaTec.Wrapper;

namespace FensaTec.Controls
{
	/// <summary>
	/// This is a special type of column in a grid
	/// </summary>
	/// <remarks>contains wrappers for the ieWareGridColCheckbox object
	/// See IeWareGridColCheckBox documentation for more information
	/// contains a grid column with a check box for selection <br/>
	/// the column should contain Boolean values
	/// </remarks>
	public class GridColCheckBox : GridCol
	{
		/// <summary>Wrapper for IeWareGridColCheckBox</summary>
		private ICrmGridColCheckBox NetGridColCheckBox;

		/// <summary>Constructor</summary>
		/// <param name="fieldName">the name of the field in the grid to which this column stands for</param>
		public GridColCheckBox( string fieldName )
			: base( fieldName, Sage.EntryTypes.CheckBox )
		{
			// The "as" cast gives null if the created column is not a check box, and the
			// properties below would then throw.
			NetGridColCheckBox = _gridCol as ICrmGridColCheckBox;
		}

		/// <summary>
		/// Construct a new grid based on a existing setGridCol grid object
		/// </summary>
		/// <param name="SetGridCol">the already configured grid column</param>
		internal GridColCheckBox( ICrmGridCol SetGridCol )
			: base( SetGridCol )
		{
			// Same cast as the public constructor; the passed column must already be a check box
			// column.
			NetGridColCheckBox = _gridCol as ICrmGridColCheckBox;
		}
 

		/// <summary>
		/// Get or set the read only state of the grid column<br/>
		/// </summary>
		/// <remarks>
		/// <para>
		/// Define if the cell is readonled or editable
		///</para>
		///<para>Default=false</para>
		///</remarks>
		public bool ReadOnly
		{
			get
			{
				return NetGridColCheckBox.ReadOnly;
			}
			set
			{
				NetGridColCheckBox.ReadOnly = value;
			}
		}

		/// <summary>
		/// Get or set the javascript values for an onclick event
		/// </summary>
		public string OnClickScript
		{
			get
			{
				return NetGridColCheckBox.OnClickScript;
			}
			set
			{
				NetGridColCheckBox.OnClickScript = value;
			}
		}
	}
}
