/*
 * Holds the complete style of one report: a list of column styles plus separate cell styles for
 * detail rows, the header row, the title and the subtitle, each created with its own defaults by
 * the constructor. The paging, grouping and parameter queries all scan the same column list and
 * differ only in which column flag they test.
 */
using System;
using System.Collections;

namespace AlteRo
{
	public class IARSStyle
	{
		/// <summary>
		/// Entries are cast to IARSColumnStyle when read, so anything else placed in this list
		/// makes Column and the scanning properties throw an InvalidCastException.
		/// </summary>
		private ArrayList _cols;
		private IARSCellStyle _detailCell;
		private IARSCellStyle _headerRowCell;
		private IARSTitleStyle _titleStyle;
		private IARSSubTitleStyle _subtitleStyle;

		public IARSStyle()
		{
			_cols = new ArrayList();
			_detailCell = new IARSCellStyle();
			_headerRowCell = new IARSCellStyle();
			_titleStyle = new IARSTitleStyle();
			_subtitleStyle = new IARSSubTitleStyle();
		}

		/// <summary>
		/// Returns null rather than throwing when the index is at or past the end, or when the list
		/// has been set to null.
		/// </summary>
		public IARSColumnStyle Column(int n)
		{
			if (_cols==null || n >= _cols.Count)
				return null;
			return (IARSColumnStyle)_cols[n];
		}

		public ArrayList Columns
		{
			get
			{
				return _cols;
			}
			set
			{
				_cols = value;
			}
		}

		public IARSCellStyle DetailCell
		{
			get
			{
				return _detailCell;
			}
			set
			{
				_detailCell = value;
			}
		}

		public IARSCellStyle HeaderRowCell
		{
			get
			{
				return _headerRowCell;
			}
			set
			{
				_headerRowCell = value;
			}
		}

		public IARSTitleStyle TitleStyle
		{
			get
			{
				return _titleStyle;
			}
			set
			{
				_titleStyle = value;
			}
		}

		public IARSSubTitleStyle SubTitleStyle
		{
			get
			{
				return _subtitleStyle;
			}
			set
			{
				_subtitleStyle = value;
			}
		}

		/// <summary>
		/// True exactly when PagingColumns would return a non-null array, so callers can test this
		/// first instead of checking for null.
		/// </summary>
		public bool IsPaging
		{
			get
			{
				foreach (IARSColumnStyle c in _cols)
					if (c.IsPage)
						return true;
				return false;
			}
		}

		public IARSColumnStyle[] PagingColumns
		{
			get
			{
				ArrayList pgcols = new ArrayList();
				foreach (IARSColumnStyle c in _cols)
					if (c.IsPage)
						pgcols.Add(c);
				// No matches give null, not a zero-length array.
				if (pgcols.Count > 0)
					return (IARSColumnStyle[])pgcols.ToArray(typeof(IARSColumnStyle));
				else
					return null;
			}
		}

		public bool IsGrouping
		{
			get
			{
				foreach (IARSColumnStyle c in _cols)
					if (c.IsGroup)
						return true;
				return false;
			}
		}

		public IARSColumnStyle[] GroupingColumns
		{
			get
			{
				ArrayList grpcols = new ArrayList();
				foreach (IARSColumnStyle c in _cols)
					if (c.IsGroup)
						grpcols.Add(c);
				if (grpcols.Count > 0)
					return (IARSColumnStyle[])grpcols.ToArray(typeof(IARSColumnStyle));
				else
					return null;
			}
		}

		public bool IsParameterize
		{
			get
			{
				foreach (IARSColumnStyle c in _cols)
					if (c.IsParam)
						return true;
				return false;
			}
		}

		public IARSColumnStyle[] ParameterColumns
		{
			get
			{
				ArrayList parmcols = new ArrayList();
				foreach (IARSColumnStyle c in _cols)
					if (c.IsParam)
						parmcols.Add(c);
				if (parmcols.Count > 0)
					return (IARSColumnStyle[])parmcols.ToArray(typeof(IARSColumnStyle));
				else
					return null;
			}
		}

		/// <summary>
		/// Cell styles write these enums as text through ToString in their XML properties, so
		/// renaming a member changes the output.
		/// </summary>
		public enum IARSTextAlignment
		{
			Left, Right, Center, General
		}

		public enum IARSTextVerticalAlign
		{
			Top, Middle, Bottom
		}

		/// <summary>
		/// A cell style that never sets a border gets None, the zero member; an unset vertical
		/// alignment is likewise Top.
		/// </summary>
		public enum IARSBorderStyle
		{
			None, Dotted, Dashed, Solid, Double, Groove, Ridge, Inset, WindowInset, Outset
		}

	}
}
