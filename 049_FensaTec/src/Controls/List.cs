using System;
using System.Collections.Generic;
using FensaTec.Wrapper;
using FensaTec.UI;
using FensaTec.Errors;

namespace FensaTec.Controls
{
	/// <summary>
	/// Creates a FensaTecGrid HTML object.
	/// </summary>
	public class List : UIObject, IList<GridCol>
	{
		/// <summary>
		/// The COM grid and _columns are kept in step: every change to columns goes through both.
		/// </summary>
		private ICrmGrid _list;
		private string _where = "";
		List<GridCol> _columns = new List<GridCol>(5);

		/// <summary>
		/// Constructor method
		/// </summary>
		/// <param name="listName">Name of the FensaTecGrid Object in the FensaTecGrid Editor</param>
		public List(string listName) : base("table") 
		{
			// A null result means no grid of that name exists, so construction fails rather than
			// leaving _list null for every property below.
			_list = CRMWrapper.GetGrid(listName);
			if (_list == null)
			{
				throw new FensaTecException("List not found: " + listName);
			}

			// Loads the columns already defined on the grid so the collection starts out matching
			// it.
			InitColumns();
			this.AddAttribute("BORDER","0");
			this.AddAttribute("CELLPADDING","0");
			this.AddAttribute("CELLSPACING","0");
		}
		
		/// <summary>
		/// Destructor method
		/// </summary>
		~List()
		{
			try
			{
				// Releases the COM reference only when the constructor got a grid; an exception
				// here is logged, not thrown.
				if (_list != null)
				{
					if (System.Runtime.InteropServices.Marshal.IsComObject(_list)) System.Runtime.InteropServices.Marshal.ReleaseComObject(_list);
				}
			}
			catch(Exception e)
			{
				CRMWrapper.LogDotNetErrorMessage("List", "Destructor", e.Message);
			}
		}

		/// <summary>
		/// The custom style sheet family.
		/// </summary>
		public string CaptionFamily 
		{
			get {return _list.CaptionFamily;}
			set {_list.CaptionFamily = value;}
		}

		/// <summary>
		/// A meaningless boolean property.
		/// </summary>
		public bool PadBottom 
		{
			get {return _list.PadBottom;}
			set {_list.PadBottom = value;}
		}

		/// <summary>
		/// The number of rows that should be viewed at a time.
		/// </summary>
		public int RowsPerScreen
		{
			get {return _list.RowsPerScreen;}
			set {_list.RowsPerScreen = value;}
		}

		/// <summary>
		/// An alternative SQL SELECT clause.
		/// </summary>
		public string SelectSql 
		{
			get { return _list.SelectSql; }
			set { _list.SelectSql = value; }
		}

		/// <summary>
		/// An alternative SQL COUNT clause.
		/// </summary>
		public string CountSql 
		{
			get {return _list.CountSql;}
			set {_list.CountSql = value;}
		}

		/// <summary>
		/// Page up, page down buttons?
		/// </summary>
		public bool ShowNavigationButtons 
		{
			get {return _list.ShowNavigationButtons;}
			set {_list.ShowNavigationButtons = value;}
		}

		/// <summary>
		/// Whether the title is displayed.
		/// </summary>
		public bool HideTitle
		{
			// Inverts the grid's ShowTitle, so true here hides the title.
			get {return !_list.ShowTitle;}
			set {_list.ShowTitle = !value;}
		}
		
		/// <summary>
		/// Extra HTML to display for a list.
		/// </summary>
		public string ExtraRowContent
		{
			get {return _list.ExtraRowContent;}
			set {_list.ExtraRowContent = value;}
		}

		/// <summary>
		/// List title.
		/// </summary>
		public string Title
		{
			get {return _list.Title;}
			set {_list.Title = value;}
		}

		/// <summary>
		/// Filter of the lists.
		/// </summary>
		public string Filter
		{
			// Kept only locally and passed to the grid when HTML is built, so changing it has no
			// effect until then.
			get {return _where;}
			set {_where = value;}
		}
		
		/// <summary>
		/// The name of the check box column.
		/// </summary>
		public string CheckBoxColumn
		{
			get {return _list.CheckBoxColumn;}
			set {_list.CheckBoxColumn = value;}
		}

		/// <summary>
		///  A Select All / Deselect All buttons?
		/// </summary>
		public bool ShowSelectUnselectButton
		{
			get {return _list.ShowSelectUnselectAllBtn;}
			set {_list.ShowSelectUnselectAllBtn = value;}
		}

		/// <summary>
		/// The custom javascript to run
		/// </summary>
		public string SelectUnselectButtonOnClickScript
		{
			get {return _list.SelectUnselectButtonOnClickScript;}
			set  {_list.SelectUnselectButtonOnClickScript = value;}
		}
		
		/// <summary>
		/// Gets or sets the GridCol at the specified zero-based index.
		/// </summary>
		/// <param name="index">The zero-based index of the item to get. </param>
		/// <returns>GridCol</returns>
		public GridCol this[int index] 
		{
			get { return _columns[index]; }
			set 
			{ 
				// Replaces the wrapper entry first, then tells the grid to put the new column at
				// the same index, passing true where Add and Insert pass false.
				this._columns[index] = value;
				_list.AddGridCol(value.getComObject(), index, true); 
			}
		}
		
		/// <summary>
		/// Gets the number of the GridCols in the labels
		/// </summary>
		public int Count
		{
			get { return this._columns.Count; }
		}

		/// <summary>
		/// Gets a value indicating whether the labels is read-only.
		/// </summary>
		public bool IsReadOnly
		{
			get { return false; }
		}

		/// <summary>
		/// Gets and returns the HTML string for the Grid.
		/// </summary>
		/// <returns>HTML string</returns>
		protected override string HtmlBody() 
		{
			// The grid runs its query with the current filter each time HTML is built.
			return _list.GetViewHtml(_where);
		}
		
		/// <summary>
		/// Searches for the specified GridCol and returns the zero-based index of the first occurrence within the entire labels.
		/// </summary>
		/// <param name="item">The GridCol to locate in the labels.</param>
		/// <returns>The zero-based index of the first occurrence of item within the entire labels, if found; otherwise, –1.</returns>
		public int IndexOf(GridCol item)
		{
			return _columns.IndexOf(item);
		}
		
		/// <summary>
		/// Searches for the column with the specified field name and returns the zero-based index of the first occurrence within the entire labels.
		/// </summary>
		/// <param name="fieldName">The field name of the GridCol to locate in the labels.</param>
		/// <returns>The zero-based index of the first occurrence of item within the entire labels, if found; otherwise, –1.</returns>
		public int IndexOf(string fieldName)
		{
			foreach (GridCol gridCol in _columns) 
			{
				if (gridCol.Name == fieldName) 
				{
					// Returns the index of the matched column; a duplicate field name always
					// resolves to the first one.
					return IndexOf(gridCol);
				}
			}
			return -1;
		}

		/// <summary>
		/// Removes the column item at the specified index.
		/// </summary>
		/// <param name="index">Position in the list to remove item at.</param>
		public void RemoveAt(int index)
		{
			// The grid removes by field name, so the name is read before the wrapper entry is
			// dropped.
			_list.RemoveGridCol(_columns[index].Name);
			_columns.RemoveAt(index);
		}

		/// <summary>
		/// Removes all columns from the UIObjectCollection.
		/// </summary>
		public void Clear()
		{
			int count = _columns.Count;
			// Walks from the end so removing an item never shifts the ones still to visit.
			for(int i = count; i>0; i--)
			{
				this.Remove(_columns[i-1]);
			}
			// Clears anything the loop did not remove.
			_columns.Clear();
		}
		
		/// <summary>
		/// Determines whether the labels contains a specific GridCol.
		/// </summary>
		/// <param name="item">The GridCol to locate in the UIObjectCollection.</param>
		/// <returns>true if the object is found in the labels; otherwise, false. </returns>
		public bool Contains(GridCol item)
		{
			return _columns.Contains(item);
		}

		/// <summary>
		/// Copies the labels to an array.
		/// </summary>
		/// <param name="array">The destination array.</param>
		/// <param name="arrayIndex">Where to start copying in the destination array?</param>
		public void CopyTo(GridCol[] array, int arrayIndex)
		{
			_columns.CopyTo(array, arrayIndex);
		}

		/// <summary>
		/// Removes the first occurrence of a specific GridCol from the labels.
		/// </summary>
		/// <param name="item">The GridCol to remove from the labels.</param>
		/// <returns>true if item is successfully removed; otherwise, false. This method also returns false if item was not found in the labels.</returns>
		public bool Remove(GridCol item)
		{
			// Returns false for a column not in the collection, without touching the grid.
			if( _columns.IndexOf(item)  >=  0)
			{
				this.RemoveAt(_columns.IndexOf(item));
				return true;
			}
			else return false;
		}
		
		/// <summary>
		/// Returns an enumerator that iterates through the labels.
		/// </summary>
		/// <returns>An IEnumerator for the entire labels.</returns>
		public IEnumerator<GridCol> GetEnumerator()
		{
			return _columns.GetEnumerator();
		}
		
		/// <summary>
		/// Returns an enumerator that iterates through the labels.
		/// </summary>
		/// <returns>An IEnumerator for the entire labels.</returns>
		System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator()
		{
			return _columns.GetEnumerator();
		}

		/// <summary>
		/// Adds a GridCol to the end of the labels.
		/// </summary>
		/// <param name="item">The GridCol to add to the end of the labels. </param>
		public void Add(GridCol item)
		{
			// The grid is given Count as the position, matching where the wrapper appends; for
			// a list of 3 columns both the grid and the wrapper use index 3.
			_list.AddGridCol(item.getComObject(), _columns.Count, false);
			_columns.Add(item);
		}

		/// <summary>
		/// Adds a GridCol to the end of the labels.
		/// </summary>
		/// <param name="index">Index to insert at.</param>
		/// <param name="item">The GridCol to add to the end of the labels. </param>
		public void Insert(int index, GridCol item)
		{
			// Index must be between 0 and Count or the wrapper throws before the grid is touched.
			_columns.Insert(index, item);
			_list.AddGridCol(item.getComObject(), index, false);
		}

		/// <summary>
		/// Creates a new GridCol and adds it to the list.
		/// </summary>
		/// <param name="fieldName">Fieldname of the column</param>
		/// <returns>GridCol</returns>
		/// <seealso cref="List.Add"/>
		/// <seealso cref="GridCol.GridCol(string)"/>
		[Obsolete("Use: New GridCol(fieldName); List.Add(GridCol);")]
		public GridCol CreateGridCol(string fieldName)
		{
			GridCol gridCol = new GridCol(fieldName);
			this.Add(gridCol);
			return gridCol;
		}

		/// <summary>
		/// Executes the grid with the filter and returns the HTML.
		/// </summary>
		/// <param name="whereFilter">Filter with or without the WHERE keyword</param>
		/// <returns>HTML string</returns>
		[Obsolete("Use the property filter and add the list to AddContent")]
		public string Execute(string whereFilter) 
		{
			// Also overwrites Filter for later renders.
			_where = whereFilter;
			return ToHtml();
		}
				
		/// <summary>
		/// Executes the grid with the filter and returns the HTML.
		/// </summary>
		/// <param name="whereFilter">Filter with or without the WHERE keyword</param>
		/// <returns>HTML string</returns>
		[Obsolete("Use the property filter and add the list to AddContent")]
		public string GetViewHtml(string whereFilter)
		{
			return this.Execute(whereFilter);
		}
		
		/// <summary>
		/// Removes GridCol 
		/// </summary>
		/// <param name="fieldName" type="string">
		///     <para>
		///         fieldName of the column to remove
		///     </para>
		/// </param>
		/// <returns>
		///     <para>
		///         Executes the gridCol delete in the Grid
		///     </para>
		/// </returns>
		[Obsolete("Use the method Remove or RemoveAt")]
		public bool RemoveGridCol(string fieldName)
		{
			foreach (GridCol gridCol in _columns) 
			{
				if (gridCol.Name == fieldName)
				{
					// Only the first column with this field name is removed.
					return Remove(gridCol);					
				}
			}
			return false;
		}
		
		/// <summary>
		/// Get GridCol from the List/Grid
		/// </summary>
		/// <param name="fieldName" type="string">
		///     <para>
		///         fieldName of the GridCol
		///     </para>
		/// </param>
		/// <returns>
		///     <para>
		///         GridCol from the Grid
		///     </para>
		/// </returns>
		[Obsolete("Use the sintax List[i]")]
		public GridCol GetGridCol(string fieldName)
		{
			foreach (GridCol gridCol in _columns) 
			{
				if (gridCol.Name == fieldName)
				{
					return gridCol;
				}
			}
			return null;
		}
		
		/// <summary>
		/// Populates the labels with labels read the FensaTecGrid
		/// </summary>
		private void InitColumns()
		{
			int count = _list.GetColumnCount();
			ICrmGridCol crmCol;
			for(int i=0; i<count; i++)
			{
				crmCol = _list.GetColumnByIndex(i);

				switch(crmCol.GridColType)
				{
					// Grid column type 45 matches EntryTypes.CheckBox, so such columns get the
					// check box wrapper.
					case 45:
						_columns.Add(new GridColCheckBox(crmCol));
						break;
					
					default:
						_columns.Add(new GridCol(crmCol));
						break;
				}
			}
		}
		
		/// <summary>
		/// Get the FensaTecGrid Interface
		/// </summary>
		internal ICrmGrid getIList
		{
			get {return _list;}
		}
		
	}

}
