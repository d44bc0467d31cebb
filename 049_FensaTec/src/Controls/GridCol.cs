using System;
using FensaTec.Wrapper;
using Sage;

namespace FensaTec.Controls
{
	/// <summary>
	/// Class representing a column in a <see cref="Grid"/> object
	/// </summary>
	/// <remarks>
	/// It contains wrappers for the IeWareGridCol object
	/// see IeWareGridCol documentation for more information
	/// The fields in a <see cref="Grid"/> object is instances of GridCol
	/// </remarks>
	public class GridCol
	{
		/// <summary>Wrapper for IeWareGridCol</summary>
		protected ICrmGridCol _gridCol;

		/// <summary>Construct a new grid column and specify the field it represents</summary>
		/// <param name="fieldName">the name of the field in the grid to which this column stands for</param>
		public GridCol( string fieldName )
		{
			// Each column owns its COM column object, which the finalizer releases.
			_gridCol = CRMWrapper.CreateGridCol( fieldName );
		}

		/// <summary>Construct a new grid column and specify the field it represents</summary>
		/// <param name="fieldName">the name of the field in the grid to which this column stands for</param>
		/// <param name="type">the type of entry</param>
		protected GridCol( string fieldName, EntryTypes type )
		{
			_gridCol = CRMWrapper.CreateGridCol( fieldName, type );
		}

		/// <summary>
		/// Construct a new grid based on a existing SetGridCol grid object
		/// </summary>
		/// <param name="SetGridCol">the already configured grid column</param>
		internal GridCol( ICrmGridCol SetGridCol )
		{
			// The passed column is taken over, not copied, so the finalizer releases it even if
			// the caller still holds it.
			_gridCol = SetGridCol;
		}


		/// <summary>
		/// Destructor
		/// </summary>
		~GridCol()
		{
			// Finalizers run on the finalizer thread, so exceptions are logged and not rethrown,
			// since a throw there would end the process.
			try
			{
				if( _gridCol != null )
					if (System.Runtime.InteropServices.Marshal.IsComObject(_gridCol)) System.Runtime.InteropServices.Marshal.ReleaseComObject( ( Object ) _gridCol );
			}
			catch( Exception ex )
			{
				CRMWrapper.LogDotNetErrorMessage( "GridCol", "Destructor", ex.Message );
			}
		}

		/// <summary>
		/// get or set the alignment of this grid column<br/>
		/// </summary>
		/// <remarks>
		/// <para>
		/// valid values:"Centre","Right" or "Left"
		/// </para>
		/// <para>Default="Left"</para>
		/// </remarks>
		public string Alignment
		{
			get
			{
				return _gridCol.Alignment;
			}
			set
			{
				_gridCol.Alignment = value;
			}
		}

		/// <summary>
		/// get or set indicator of whether the grid can be ordered on this column
		/// </summary>
		/// <remarks>
		/// <para>Valid values:<br/>true<br/>false</para>
		/// <para>Default=false</para>
		/// </remarks>
		public bool AllowOrderBy
		{
			get
			{
				return _gridCol.AllowOrderBy;
			}
			set
			{
				_gridCol.AllowOrderBy = value;
			}
		}

		/// <summary>
		/// get or set the script that is excuted when the grid is started
		/// </summary>
		/// <remarks>
		/// <para>
		/// This can be used for example to add a javascript that can be
		/// available in all cells of a column.
		/// </para>
		/// <para>Default=""</para>
		/// </remarks>
		public string CreateScript
		{
			get
			{
				return _gridCol.CreateScript;
			}
			set
			{
				_gridCol.CreateScript = value;
			}
		}

		/// <summary>
		/// get or set an optional asp file that replaces the default action when a row in the grid is clicked
		/// </summary>
		/// <remarks>
		/// <para>default=""</para>
		/// </remarks>
		public string CustomActionFile
		{
			get
			{
				return _gridCol.CustomActionFile;
			}
			set
			{
				_gridCol.CustomActionFile = value;
			}
		}

		/// <summary>
		/// get or set the idField of the entity in the grid column, ids are typically taken from the field containing
		/// %_KEY_% like Comp_CompanyId
		/// </summary>
		public string CustomIdField
		{
			get
			{
				return _gridCol.CustomIdField;
			}
			set
			{
				_gridCol.CustomIdField = value;
			}
		}

		/// <summary>
		/// get or set the jump Action i.e default action that is carried out when a row is clicked
		/// </summary>
		/// <remarks>
		/// <para>
		/// Valid values:<br/> &lt;0 to disable default action - nothing happens<br/> 0 default action
		/// </para>
		/// </remarks>
		public int JumpAction
		{
			get
			{
				return _gridCol.JumpAction;
			}
			set
			{
				_gridCol.JumpAction = value;
			}
		}

		/// <summary>
		/// get or set the entity name for the target entity to which the user can drill down via the grid
		/// default action or via a popmenu containing a drill down 
		/// </summary>
		public string JumpEntity
		{
			get
			{
				return _gridCol.JumpEntity;
			}
			set
			{
				_gridCol.JumpEntity = value;
			}
		}

		/// <summary>
		/// get or set the KeyId of the target entity to which the user can drill down
		/// via the grid default action or via a popmenu containing a drill down 
		/// </summary>
		public int JumpKey
		{
			get
			{
				return _gridCol.JumpKey;
			}
			set
			{
				_gridCol.JumpKey = value;
			}
		}

		/// <summary>
		/// get or set the order by Desc
		/// </summary>
		public bool OrderByDescending
		{
			get
			{
				return _gridCol.OrderByDesc;
			}
			set
			{
				_gridCol.OrderByDesc = value;
			}
		}

		/// <summary>
		/// get or set if you want to show the captions of the columns in the grid
		/// </summary>
		public bool ShowHeading
		{
			get
			{
				return _gridCol.ShowHeading;
			}
			set
			{
				_gridCol.ShowHeading = value;
			}
		}

		/// <summary>
		/// get or set the indicator whether the grid will display a tick box for row selection
		/// </summary>
		/// <remarks>
		/// <para>
		/// Valid values:<br/>"true"<br/>"false"
		/// </para>
		/// <para>Default=false</para>
		/// </remarks>
		public bool ShowSelectAsGif
		{
			get
			{
				return _gridCol.ShowSelectAsGif;
			}
			set
			{
				_gridCol.ShowSelectAsGif = value;
			}
		}

		/// <summary>
		/// Default: true
		/// set the indicator of visibility to either true or false
		/// </summary>
		public bool IsVisible
		{
			get
			{
				return _gridCol.Visible;
			}
			set
			{
				_gridCol.Visible = value;
			}
		}

		/// <summary>
		/// get the name of the field in the Grid
		/// </summary>
		public string Name
		{
			get
			{
				return _gridCol.FieldName;
			}
			// Renaming is internal because the field name binds the column to its data.
			internal set
			{
				_gridCol.FieldName = value;
			}
		}

		/// <summary>
		/// get internal grid column object
		/// </summary>
		/// <returns>returns Wrapper.ICrmGridCol</returns>
		/// <remarks>This member is for internal use only</remarks>
		internal ICrmGridCol getComObject()
		{
			// Returns the live COM object; callers must not release it, since the finalizer
			// already does.
			return _gridCol;
		}
	}
}
