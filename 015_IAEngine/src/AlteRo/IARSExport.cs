/*
 * Builds a Reporting Services report definition (RDL, 2003/10 schema) from an IACommand's query
 * result, and can publish it through IASQLRS. ToRDL writes the parts in a fixed order: the report
 * header, then a body holding a title, the filter labels and a matrix, then data sources, the
 * total width, data sets and the closing properties. Layout uses two running positions that all
 * the methods share. _atY grows as the title and slice rows are placed, and _atX grows with each
 * matrix column and row grouping, so the Width written after Body equals their sum. Building the
 * matrix also fills two field tables that DataSets later turns into Field elements, so DataSets
 * must run after Body.
 */
using System;
using System.Collections;
using System.Text.RegularExpressions;
using IAEngine;
using IAEngine.IAUserSession;
using IAEngine.IAUserCommand;
using IAEngine.IAEngineEnum;

namespace AlteRo
{
	public class IARSExport
	{
		// reference to the actual query
		IACommand _c = null;
		
		// datasets
		Hashtable _fieldNames;
		/// <summary>
		/// Works together with the table above. _fieldNames maps each measure field name to its
		/// dotted member data field and is filled by MatrixRows. This table maps "G"-prefixed
		/// grouping field names to GroupField entries and is filled by FormFieldGroupingName. When
		/// the same name is produced twice, its entry is overwritten rather than duplicated.
		/// </summary>
		Hashtable _fieldNameTitles;

		// main titles
		string _title = null;
		string _description = null;

		// where to go from report ("/reportserver/reportviewer.aspx?../iaquery.rdl")
		string _linkToUrl = null;
		string _linkToPath = null;

		// siza's
		double _cellW = 2;
		/// <summary>
		/// All sizes here are in inches, since AsInches appends "in". _cellW is the width of every
		/// matrix column, row header and slice label.
		/// </summary>
		double _cellH = 0.25;
		double _titleH = 1;
		double _marginT = 1;
		double _marginL = 1;
		double _marginR = 1;
		double _marginB = 1;

		/// <summary>
		/// Vertical cursor for report items: ReportTitle and ReportSlice advance it, and Matrix
		/// uses it as its Top. Nothing resets it, so a second ToRDL call on the same instance
		/// starts lower on the page.
		/// </summary>
		double _atY = 0;
		/// <summary>
		/// Total width, built up by MatrixColumns (one _cellW per column coordinate) and by
		/// RowGroupings (one _cellW per row grouping). ToRDL writes it as the report Width.
		/// </summary>
		double _atX = 0;

        /// <summary>
        /// Shared by the DataSet element and the matrix DataSetName, so the matrix binds to that
        /// dataset.
        /// </summary>
        string __data_name = "IAQData";
        /// <summary>
        /// DataSources replaces this with the cube catalog name before DataSets writes it as
        /// DataSourceName.
        /// </summary>
        string __datasourcename = "IAQDataSource";

		/// <summary>
		/// Running suffix for Counter_s, kept per instance so that textbox names stay distinct
		/// within one report.
		/// </summary>
		int _Counter = 0;

		public IARSExport(IACommand c)
		{
			_c = c;
			_fieldNames = new Hashtable();
			_fieldNameTitles = new Hashtable();			
		}

		/// <summary>
		/// Renders the report into memory and publishes it. The writer is flushed before the
		/// StringWriter is read so that buffered output is included, and the text is sent to
		/// IASQLRS as UTF-16 bytes together with Description.
		/// </summary>
		public void Publish(string url, string aPath, string aReportName)		
		{	
			// Create IAQUERY
			System.IO.StringWriter _ss = new System.IO.StringWriter();
			IAXmlWriter _x = new IAXmlWriter(_ss);
			ToRDL(_x);
			_x._flush();
			string _t_s = _ss.ToString();
			_x._close();

			// binary:
			System.Text.UnicodeEncoding _u = new System.Text.UnicodeEncoding();
			byte[] _b = _u.GetBytes(_t_s);

			// RunSQLRS
			IASQLRS _q = new IASQLRS(url);
			_q.Publish(aPath, aReportName, _b, Description);
			_q.Remove();
		}

		/// <summary>
		/// Writes the report to aFilePath, reads that file back and publishes its UTF-8 bytes. The
		/// file is left on disk after publishing.
		/// </summary>
		public void Publish(string aFilePath, string url, string aPath, string aReportName)
		{	
			ToRDL(aFilePath);
			
			System.IO.StreamReader _r = new System.IO.StreamReader(aFilePath);
			string _t_s = _r.ReadToEnd();
			_r.Close();

			// binary:
			System.Text.UTF8Encoding _u = new System.Text.UTF8Encoding();
			byte[] _b = _u.GetBytes(_t_s);

			// RunSQLRS
			IASQLRS _q = new IASQLRS(url);
			_q.Publish(aPath, aReportName, _b, Description);
			_q.Remove();
		}

		public string Title
		{
			get
			{
				// Resolves the title on first read and caches it: QueryTitle first, then QueryName
				// if that is null or empty, then the fixed "IAReport". Setting null makes the next
				// read resolve it again.
				if (_title != null)
				{
					return _title;
				}
				_title = _c.QueryTitle;
				if (_title == null || _title.Length == 0)
				{
					_title = _c.QueryName;
				}
				if (_title == null || _title.Length == 0)
				{
					_title = "IAReport";
				}
				return _title;
			}
			set
			{
				_title = value;
			}
		}
		
		public string Description
		{
			get
			{
				// Falls back to Title only when the value is null; an empty string is returned as
				// it is. This property goes only to IASQLRS, because the RDL Description element
				// is fixed text.
				if (_description == null)
				{
					return Title;
				}
				return _description;
			}
			set
			{
				_description = value;
			}
		}

		public void SetLinkTo(string url, string aPath)
		{
			_linkToUrl = url;
			_linkToPath = aPath;		
		}
		
		public string LinkToUrl
		{
			get		{return _linkToUrl;}
			set		{_linkToUrl = value;}
		}
		
		public string LinkToPath
		{
			get		{return _linkToPath;}
			set		{_linkToPath = value;}
		}

		/// <summary>
		/// Closes the writer after rendering, so the file is complete before the file-based Publish
		/// reads it back.
		/// </summary>
		public void ToRDL(string aFilePath)
		{
			IAXmlWriter _x = new IAXmlWriter(aFilePath);
            ToRDL(_x);
			_x._close();
		}
		
		
        /// <summary>
        /// ToRDL in xml via xmlwriter
        /// </summary>
        /// <param name="_x">IAXmlWriter</param>
        public void ToRDL(IAXmlWriter _x)
        {
            // The order matters. Body fills _atX and both field tables, which the Width node and
            // DataSets read afterwards, and DataSources sets __datasourcename before DataSets
            // writes it.
            StartToRDL(_x);
            Body(_x);
            DataSources(_x);
            _x._node("Width", AsInches(_atX));
            DataSets(_x);
            FinishToRDL(_x);
        }


		/// <summary>
		/// Start Rdl into IAXmlWriter
		/// </summary>
		/// <param name="_x">IAXmlWriter</param>
		private void StartToRDL(IAXmlWriter _x)
		{
            // Opens the Report root element, which stays open until FinishToRDL closes it.
            _x._node("Report");
			_x._pair("xmlns", "http://schemas.microsoft.com/sqlserver/reporting/2003/10/reportdefinition");
			_x._pair("xmlns:rd", "http://schemas.microsoft.com/SQLServer/reporting/reportdesigner");
		}

		private void Body(IAXmlWriter _x)
		{
			// RightMargin and TopMargin are written as siblings of Body inside Report. The body
			// height is a single _cellH, while each item is placed by its own Top value.
			_x._node("RightMargin", AsInches(_marginR));		
			_x._node("Body");
			ReportItems(_x);
			_x._node("Style");
			_x._end();
			_x._node("Height", AsInches(_cellH));
			_x._end();
			_x._node("TopMargin", AsInches(_marginT));
		}

		private void ReportItems(IAXmlWriter _x)
		{
			// Items are written top to bottom in the same order in which they advance _atY, so the
			// matrix lands below the title and the filter labels.
			_x._node("ReportItems");
			ReportTitle(_x);
			ReportSlice(_x);
			Matrix(_x);
			_x._end();
		}
		
		private void ReportTitle(IAXmlWriter _x)
		{
			_x._node("Textbox", "Name", "Title");
			_x._node("Value", Title);
			// The title sits at the current _atY and moves it down by _titleH; on the first call,
			// _atY goes from 0 to 1. The hyperlink action is added only when a link URL was set.
			_x._node("Top", AsInches(_atY));
			_atY = _atY + _titleH;
			_x._node("Height", AsInches(_titleH));
			ReportTitleStyle(_x);
			if (_linkToUrl != null)
			{
				_x._node("Action");
                string _f = _linkToUrl + "?file=" + _linkToPath;
				_x._node("Hyperlink", _f);
				_x._end();
			}
			_x._end();
		}

		private void ReportSlice(IAXmlWriter _x)
		{
			// Writes one row per member on the filter axis. The dimension caption goes at Left 0
			// and the member caption at Left _cellW. After all members, one more _cellH is added
			// as a gap. With two filter members after the title, _atY goes 1, 1.25, 1.5 and ends
			// at 1.75, which becomes the matrix Top.
			IAResult _r = _c.Result;
			IAResultAxes _as = _r.ResultAxes;
			IAResultAxis _a = _as[IAAxisConstants.AXIS_FILTER];
			IAResultCoordinates _cs = _a.ResultCoordinates;
			foreach (IAResultCoordinate _rc in _cs)
			{
				IAMemberSet _set = _rc.Tuple;
				foreach (IAMember _m in _set)
				{
					// Captions may repeat across members, so Counter_s appends a running number to
					// keep textbox names unique.
					_x._node("Textbox", "Name", "L" + FormCompliantName(_m.Dimension.Caption) + Counter_s());
					_x._node("Value", _m.Dimension.Caption);
					_x._node("Top", AsInches(_atY));
					_x._node("Left", AsInches(0.0));
					_x._node("Height", AsInches(_cellH));
					_x._node("Width", AsInches(_cellW));
					SliceHeaderTitleStyle(_x);
					_x._end();

					_x._node("Textbox", "Name", "L" + FormCompliantName(_m.Caption) + Counter_s());
					_x._node("Value", _m.Caption);
					_x._node("Top", AsInches(_atY));
					_x._node("Left", AsInches(_cellW));
					_x._node("Height", AsInches(_cellH));
					_x._node("Width", AsInches(_cellW));
					SliceValueStyle(_x);
					_x._end();
					_atY = _atY + _cellH;
				}
			}
			_atY = _atY + _cellH;
		}

		private void Matrix(IAXmlWriter _x)
		{
			// Child elements are written in this order: position, style, the cell row, the column
			// widths, the dataset binding, then the column and row groupings.
			_x._node("Matrix", "Name", "IAQuery");
			_x._node("Top", AsInches(_atY));
			MatrixStyle( _x);
			MatrixRows(_x);
			MatrixColumns(_x);
			Dataset(_x);
			ColumnGroupings(_x);
			RowGroupings(_x);
			_x._end();
		}

		private void MatrixRows(IAXmlWriter _x)
		{
			// Builds one matrix row with a data cell for each column-axis coordinate. The tuple
			// [Measures].[Sales], [Time].[2001] gives the field R__Measures___Sales__Time___2001_,
			// which is bound to [Measures].[Sales].[Time].[2001].
			_x._node("MatrixRows");
			_x._node("MatrixRow");
			_x._node("MatrixCells");
			IAResult _r = _c.Result;
			IAResultAxes _as = _r.ResultAxes;
			IAResultAxis _a = _as[IAAxisConstants.AXIS_COLUMNS];
			IAResultCoordinates _cs = _a.ResultCoordinates;
            IAMemberSet _set;
            string _f;
            string _fs;
			foreach (IAResultCoordinate _rc in _cs)
			{
                _set = _rc.Tuple;
                _f = "R_";
                _fs = "";
                foreach (IAMember _m in _set)
                {
                    // The member is looked up again by unique name through its session, and the
                    // name used comes from that looked-up member.
                    IAMember _vm = ((IASession)_m.mySession).FindMemberByName(_m.UniqueName);
                    string _n = FormMemberName(_vm);
                    _f = _f + FormCompliantName(_n);
                    _fs = _fs + _n + ".";
                }
                // Removes the trailing period that the loop leaves.
                _fs = _fs.Trim('.');
				_fieldNames[_f] = _fs;
				_x._node("MatrixCell");
				_x._node("ReportItems");
				_x._node("Textbox", "Name", _f);
				_x._node("Value", "=Sum(Fields!" + _f + ".Value)");
				MatrixCellStyle(_x);
				_x._end();
				_x._end();
				_x._end();
			}
			_x._end();
			_x._node("Height", AsInches(_cellH));
			_x._end();
			_x._end();
		}

		private void MatrixColumns(IAXmlWriter _x)
		{
			// Writes one MatrixColumn of width _cellW per column-axis coordinate and adds each to
			// _atX. Three coordinates add 6 inches with the default _cellW of 2.
			_x._node("MatrixColumns");
			IAResult _r = _c.Result;
			IAResultAxes _as = _r.ResultAxes;
			IAResultAxis	 _a  = _as[IAAxisConstants.AXIS_COLUMNS];
			IAResultCoordinates _cs = _a.ResultCoordinates;
			IAResultCoordinate _lc = _cs[_cs.Count - 1];
			
			for (int _i = 0; _i < _cs.Count; _i++)
			{
				_x._node("MatrixColumn");
				_x._node("Width", AsInches(_cellW));
				_atX = _atX + _cellW;
				_x._end();
			}
			_x._end();
		}


		/// <summary>
		/// Node of the column header tree. Name holds a member unique name and Caption its caption,
		/// while a holds the child nodes for the next member position in the tuple.
		/// </summary>
		internal class _Head
		{
			/// <summary>
			/// Static counter shared by all instances and never reset, so N keeps growing across
			/// reports. It only makes N_S distinct.
			/// </summary>
			internal static int _HeadCount = 0;
			
			internal _Head(string s, string ss)
			{
				_s = s;
				_ss = ss;
				_a = new ArrayList();
				_n = ++_HeadCount;
			}
			
			string  _s;
			string  _ss;
			ArrayList _a;
			int _n;

			internal string Name
			{
				get {return _s;}
			}

			internal string Caption
			{
				get {return _ss;}
			}

			internal int N
			{
				get {return _n;}
			}
			
			internal string N_S
			{
				get {return _s + "_" + Convert.ToString(_n);}
			}

			internal ArrayList a
			{
				get {return _a;}
			}
		}

		/// <summary>
		/// Returns the child list of the node in _a whose Name equals s, first adding a new node if
		/// none matches. For a node that already exists, the caption passed in is ignored and the
		/// first caption is kept.
		/// </summary>
		private ArrayList _Inc(ArrayList _a, string s, string ss)
		{
			foreach (_Head _h in _a)
			{
				if (_h.Name == s)
				{
					return _h.a;
				}
			}
			_Head _hh = new _Head(s, ss);
			_a.Add(_hh);
			return _hh.a;
		}

		/// <summary>
		/// Top level of the column header tree. BuildColumnStructure sets it, and NameOf and
		/// TitlesAt read it.
		/// </summary>
		ArrayList a_top = null;
		
		/// <summary>
		/// Merges the column-axis tuples into a prefix tree keyed by unique name. For example,
		/// tuples (2001, Q1), (2001, Q2) and (2002, Q1) give two top nodes: 2001 with children Q1
		/// and Q2, and 2002 with child Q1.
		/// </summary>
		private void BuildColumnStructure(IAResultCoordinates aCoords)
		{
			a_top = new ArrayList();
			foreach (IAResultCoordinate _r in aCoords)
			{
				IAMemberSet _set = _r.Tuple;
				ArrayList _l = a_top;
				foreach (IAMember _m in _set)
				{
					_l = _Inc(_l, _m.UniqueName, _m.Caption);
				}
			}
		}
		
		private int DepthOf(ArrayList _t)
		{
			// Counts the levels of the tree. A null or empty list counts 0, and each level adds
			// one to its deepest child, so the example tree has depth 2.
			if (_t == null || _t.Count == 0)
				return 0;
			int _max = 0;
			foreach (_Head _h in _t)
			{
				int _mh = DepthOf(_h.a);
				if (_mh > _max)
					_max = _mh;
			}
			return ++_max;
		}
		
		private int WidthOf(ArrayList _t)
		{
			int _r = 0;	// return value
			// Counts leaves: a node with no children counts as 1 through this empty-list case. In
			// the example, 2001 has width 2, 2002 has width 1 and the whole tree has width 3.
			if (_t == null || _t.Count == 0)
				return 1;	// default value 
			foreach (_Head _h in _t)
			{
				_r += WidthOf(_h.a);
			}
			return _r; 
		}

		private string NameOf(int l)
		{
			// Follows the first child l times and returns the name of that node, so each level's
			// grouping is named after its leftmost node. l must be below the depth, or indexing an
			// empty list throws.
			ArrayList _t = a_top;
			for (int i = 0; i < l; i++)
				_t = ((_Head)_t[0]).a;
			return ((_Head)(_t[0])).Name;
		}

		private ArrayList  TitlesAt(int l)
		{
			// build return list
			ArrayList _r = new ArrayList();
			TitlesTo(_r, a_top, l, 0);
			return _r;
		}

		private void TitlesTo(ArrayList a, ArrayList  from, int level, int at)
		{
			// Collects every node at depth level, left to right, recursing one level per call
			// until at equals level. For level 0 in the example, it yields 2001 and 2002.
			if (from == null || from.Count == 0)
				return;
			foreach(_Head _h in from)
			{
				if (at == level)
				{
					a.Add(_h);
				}
				else
				{
					TitlesTo(a, _h.a, level, at + 1);
				}
			}
		}
		
		private void ColumnGroupings(IAXmlWriter _x)
		{
			_x._node("ColumnGroupings");
			
			IAResult _r = _c.Result;
			IAResultAxes _as = _r.ResultAxes;
			IAResultAxis	 _a  = _as[IAAxisConstants.AXIS_COLUMNS];
			IAResultCoordinates _cs = _a.ResultCoordinates;
			BuildColumnStructure(_cs);

			// Width of the whole column area, one _cellW per coordinate, used for every grouping
			// rectangle.
			double _lch = _cs.Count * _cellW;
			// Writes one dynamic column grouping per tree level except the deepest, which the
			// static columns below cover. A depth-2 tree gives one dynamic grouping.
			for (int _i = 0; _i < DepthOf(a_top) - 1; _i++)
			{
				_x._node("ColumnGrouping");
				_x._node("DynamicColumns");
				
				// Registers the grouping field with AsValue false, so DataSets binds it to the
				// [MEMBER_CAPTION] data field of that name.
				string nameOf = FormFieldGroupingName(NameOf(_i), NameOf(_i), null, false);
				
				_x._node("Grouping", "Name", nameOf + "_group");
				_x._node("GroupExpressions");
				_x._node("GroupExpression", "=Fields!" + nameOf + ".Value");	
				_x._end();
				_x._end();
				_x._node("ReportItems");
				_x._node("Rectangle", "Name", nameOf + "_rectangle");
				_x._node("Height", AsInches(_cellH));
				_x._node("Width", AsInches(_lch));
				ColumnHeaderStyle(_x);
				_x._node("ReportItems");
				int l = 0;
				foreach(_Head _h in TitlesAt(_i))
				{
					// Each header spans as many cells as its node has leaves, and starts after the
					// cells of the headers before it. With the default _cellW, 2001 is 4 inches
					// wide at Left 0, and 2002 is 2 inches wide at Left 4.
					int n = WidthOf(_h.a);
					double sn = n * _cellW;					
					_x._node("Textbox", "Name", FormCompliantName("L", _h.N_S) + Counter_s());
					_x._node("Value", _h.Caption);
					_x._node("Height", AsInches(_cellH));
					_x._node("Width", AsInches(sn));
					_x._node("Left", AsInches(l * _cellW));
					ColumnHeaderTitleStyle(_x);
					_x._end();
					l = l + n;
				}
				_x._end();
				_x._end(); 
				_x._end(); 
				_x._end(); 
				_x._node("Height", AsInches(_cellH));
				_x._end(); 
			}
			
			// static Columns
			_x._node("ColumnGrouping");
			_x._node("StaticColumns");
			// Writes one static column per coordinate, captioned with the last member of its
			// tuple. The coordinate index in the name keeps repeated members distinct.
			for (int i = 0; i < _cs.Count; i++)
			{
				IAResultCoordinate _lc = _cs[i];
				IAMemberSet _lset = _lc.Tuple;
				IAMember _lm = _lset[_lset.Count - 1];
				_x._node("StaticColumn");
				_x._node("ReportItems");
				string _f = FormCompliantName("L", _lm.Name + "_" + System.Convert.ToString(i));
				_x._node("Textbox", "Name", _f);
				_x._node("Value", _lm.Caption);
				_x._node("Width", AsInches(_cellW));
				ColumnHeaderTitleStyle(_x);
				_x._end();
				_x._end();
				_x._end();
			}
				_x._end();
			_x._node("Height", AsInches(_cellH));
			_x._end();
			_x._end();
		}

		private void RowGroupings(IAXmlWriter _x)
		{
			_x._node("RowGroupings");
			
			IAResult _r = _c.Result;
			IAResultAxes _as = _r.ResultAxes;
			IAResultAxis	 _a  = _as[IAAxisConstants.AXIS_ROWS];
			IAResultCoordinates _cs = _a.ResultCoordinates;

			// Picks one member per dimension and level on the row axis, then writes a dynamic row
			// grouping for each, outermost first.
			SortedList _sa = new SortedList();
			ArrayList _da = new ArrayList();
			foreach (IAResultCoordinate _rr in _cs)
			{
				IAMemberSet _set = _rr.Tuple;
				for (int _i = 0; _i < _set.Count; _i++)
				{
					IAMember _m = _set[_i];
					// dimensions
					int _dp = _da.IndexOf(_m.Dimension.Name);
					if (_dp < 0)
					{
						_dp = _da.Add(_m.Dimension.Name);
					}
					// The key combines the dimension's order of first appearance with the level
					// number, so the SortedList orders by dimension, then by level. For example,
					// the second dimension seen, at level 2, gets 1002. This ordering holds while
					// level numbers stay below 1000.
					int _d = _dp*1000 + _m.LevelNumber;
					
					// Only the first member found for each key is kept.
					if (!_sa.ContainsKey(_d))
					{
						_sa.Add(_d, _m);
					}
				} // foreach _set
			}
			foreach (IAMember _m in _sa.GetValueList())
			{
				// A level whose "G" field name is already registered, such as a level name that
				// appears again, produces no second grouping.
				if (!ExistsGroupingName(_m.LevelName))
				{
					// Regular levels register their field with AsValue true, so DataSets writes
					// the member caption as the field Value. Other level types bind to the
					// [MEMBER_CAPTION] data field of the level name.
					bool _hasLevel = _m.Level.LevelType == (int)IAEngine.IAEngineEnum.IALevelTypes.MDLEVEL_TYPE_REGULAR;
					string _mcf = FormFieldGroupingName(_m.LevelName, _m.UniqueName, _m.Caption, _hasLevel);

					_x._node("RowGrouping");							
					_x._node("DynamicRows");
					_x._node("Grouping", "Name", _mcf + "_group");
					
					_x._node("GroupExpressions");
					_x._node("GroupExpression", "=Fields!" + _mcf + ".Value");	
					_x._end();

					_x._end();
					_x._node("ReportItems");
					_x._node("Textbox", "Name", FormCompliantName("L", _m.LevelName) + Counter_s());
					_x._node("Value", "=Fields!" + _mcf + ".Value");
					RowHeaderTitleStyle(_x);
					_x._end();
					_x._end();
					_x._end(); 
					_x._node("Width", AsInches(_cellW));
					// Each row grouping adds one header column of width _cellW to the report
					// width.
					_atX = _atX + _cellW;
					_x._end(); 
				}
			}
			_x._end();
		}
		
		private void Dataset(IAXmlWriter _x)
		{
			_x._node("DataSetName", __data_name);
		}
		
		private void DataSources(IAXmlWriter _x)
		{
			string _ds = _c.Session.Cube.CatalogName;
			// The catalog name is stored so that DataSets refers to the same data source. A new
			// GUID is generated on every rendering.
			__datasourcename = _ds;
			_x._node("DataSources");
			_x._node("DataSource", "Name", _ds);
			_x._node("rd:DataSourceID", System.Guid.NewGuid().ToString());
			_x._node("ConnectionProperties");
			_x._node("DataProvider", "OLEDB");
			_x._node("ConnectString", _c.BaseConnectionString);
			_x._node("IntegratedSecurity", "true");
			_x._end();
			_x._end();
			_x._end();
			
		}


		private void DataSets(IAXmlWriter _x)
		{
			_x._node("DataSets");
            _x._node("DataSet", "Name", __data_name);
				_x._node("Fields");
					// Measure fields are typed System.Object and the grouping fields below are
					// typed System.String. Hashtable order is unspecified, so field order may
					// differ between renderings.
					foreach(DictionaryEntry _d in _fieldNames)
					{
						_x._node("Field", "Name", (string) _d.Key);
						_x._node("DataField", (string) _d.Value);
						_x._node("rd:TypeName", "System.Object");
						_x._end();
					}
					foreach(DictionaryEntry _d in _fieldNameTitles)
					{
						_x._node("Field", "Name", (string) _d.Key);
						GroupField _f = (GroupField) _d.Value;
						if (_f.AsValue)
						{
							_x._node("Value", _f.Value);
						}
						else
						{
							_x._node("DataField", _f.Name + ".[MEMBER_CAPTION]");
						}
						_x._node("rd:TypeName", "System.String");
						_x._end();
					}
					_x._end();
				_x._node("Query");
					_x._node("DataSourceName", __datasourcename);
					{
					// The pre-subset MDX is used as the command text when it is present; otherwise
					// the plain MDX is used.
					string _mdx = _c.PreSubsetMDXString;
					if (_mdx == null || _mdx.Length == 0)
					{
						_mdx = _c.MDXString;
					}
					_x._node("CommandText", _mdx);
					_x._node("Timeout", "30");
						_x._end();
					_x._end();
			_x._end();
					}
		}
		
		private void FinishToRDL(IAXmlWriter _x)
		{
			// Writes the remaining report properties, including a new report GUID, and closes the
			// Report element that StartToRDL opened.
			_x._node("LeftMargin", AsInches(_marginL));	
			_x._node("rd:SnapToGrid", "true");
			_x._node("rd:DrawGrid", "true");			
			_x._node("Description", "IA Exported");
			_x._node("rd:ReportID", System.Guid.NewGuid().ToString());
			_x._node("BottomMargin", AsInches(_marginB));
			_x._end();
		}
		
		
        private string Counter_s()
        {
            // Yields "_1", "_2" and so on for this instance.
            _Counter++;
            return "_" + _Counter.ToString();
        }
		
		private string FormCompliantName(string aName)
        {
            // Replaces each non-word character with an underscore, so the name can serve as an RDL
            // item or field name: [Time].[2001] becomes _Time___2001_.
            Regex _rx = new Regex("[\\W]");
            string _r = _rx.Replace(aName, "_");
            return _r; 
        }
		
		private string FormCompliantName(string _first, string aName)
		{
			string _n = _first + FormCompliantName(aName);
			return _n;
		}
		

		private string FormFieldGroupingName(string aName, string dataName, string aValue, bool asValue)
		{
			// Builds the "G" field name and records its GroupField. A later call with the same
			// name overwrites the entry.
			string _n = FormCompliantName("G", aName);
			_fieldNameTitles[_n] = new GroupField(aName, dataName, aValue, asValue);
			return _n;
		}
		
		private bool ExistsGroupingName(string aName)
		{
			// Checks for the same "G" name that FormFieldGroupingName would build.
			string _n = FormCompliantName("G", aName);
			return (_fieldNameTitles[_n] != null);
		}
		
		static Regex _IACaptureNameRx = new IAEngine.IAEngineRx.IACaptureNameRx();
		private static string ParseUniqueName(string from)
		{
			try
			{
				MatchCollection _mc = _IACaptureNameRx.Matches(from);
				foreach (Match _m in _mc)
				{
					from = _m.Groups[1].Captures[0].Value;
				}
			}
			catch
			{
			}

			return from;
		}
		
		private string FormMemberName(IAMember aMember)
		{
			string _n = aMember.UniqueName;
			return _n;
		}
		
		
		private void MatrixStyle(IAXmlWriter _x)
		{
			_x._node("Style");
			BorderStyle(_x, _Item_Types._matrix_type);
			_x._end();
		}
		
		private void MatrixCellStyle(IAXmlWriter _x)
		{
			_x._node("Style");
			BorderStyle(_x, _Item_Types._cell_type);
			_x._end();
		}

		private void RowHeaderStyle(IAXmlWriter _x)
		{
			_x._node("Style");
			BorderStyle(_x, _Item_Types._row_type);
			_x._end();
		}
		
		private void ColumnHeaderStyle(IAXmlWriter _x)
		{
			_x._node("Style");
			BorderStyle(_x, _Item_Types._column_type);
			_x._end();
		}

		private void RowHeaderTitleStyle(IAXmlWriter _x)
		{
			_x._node("Style");
			_x._node("Color", "darkblue");
			BorderStyle(_x, _Item_Types._row_type);
			_x._end();
		}

		private void ColumnHeaderTitleStyle(IAXmlWriter _x)
		{
			_x._node("Style");
			_x._node("TextAlign", "Center");
			_x._node("BackgroundColor", "steelblue");
			_x._node("Color", "white");
			BorderStyle(_x, _Item_Types._column_type);
			_x._end();
		}

		private void SliceHeaderTitleStyle(IAXmlWriter _x)
		{
			_x._node("Style");
			_x._node("TextAlign", "Left");
			_x._node("BackgroundColor", "darkblue");
			_x._node("Color", "white");
			_x._node("FontWeight", "Bold");
			BorderStyle(_x, _Item_Types._slice_head_type);			
			_x._end();
		}

		private void SliceValueStyle(IAXmlWriter _x)
		{
			_x._node("Style");
			_x._node("TextAlign", "Left");
			BorderStyle(_x, _Item_Types._slice_type);
			_x._end();
		}
        
		private enum _Item_Types
		{
			_cell_type = 1,
			_column_type = 2,
			_row_type = 3,
			_matrix_type = 4,
			_slice_type = 5,
			_slice_head_type = 6
		}

		private void BorderStyle(IAXmlWriter _x, _Item_Types onItem)
		{			
			// Every item gets a solid border. The border color is dark blue for slice headers,
			// white for slice values and black for all others.
			_x._node("BorderStyle");				
			_x._node("Default", "Solid");			
			_x._end();

			_x._node("BorderColor");							
			switch (onItem)
			{
				case _Item_Types._slice_head_type:
				{
					_x._node("Default", "darkblue");
					break;
				}
				case _Item_Types._slice_type:
				{
					_x._node("Default", "white");
					break;
				}
				case _Item_Types._column_type:				
				{
					_x._node("Default", "black");
					break;
				}
				default:
				{
					_x._node("Default", "black");
					break;
				}
			}
			_x._end();
		}

		private void ReportTitleStyle(IAXmlWriter _x)
		{
			_x._node("Style");
			_x._node("TextAlign", "Left");
			_x._node("FontWeight", "Bold");
			_x._end();
		}

		/// <summary>
		/// Convert.ToString uses the invariant culture, so values such as 0.25 always use a period
		/// as the decimal separator.
		/// </summary>
		private string AsInches(double _d)
		{
			return Convert.ToString(_d, System.Globalization.CultureInfo.InvariantCulture)+"in";
		}

		/// <summary>
		/// Describes a grouping field for DataSets. Name is used for the [MEMBER_CAPTION] data
		/// field, and Value is the literal caption that is written when AsValue is true.
		/// </summary>
		internal class GroupField
		{
			private string _name;
			private string _dname;
			private string _value;
			private bool _asValue;
			
			internal GroupField(string n, string d, string v, bool asV)
			{
				_name = n;
				_dname = d;
				_value = v;
				_asValue = asV;
			}
			
			internal string Name
			{
				get {return _name;}
			}
			
			internal string DataName
			{
				get {return _dname;}
			}

			internal string Value
			{
				get {return _value;}
			}

			internal bool AsValue
			{
				get {return _asValue;}
			}
		}
	}
}
