using System;
using System.Runtime.InteropServices;
using IAEngine.IAEngineEnum;
using IAEngine.IAEngineMDX;
using IAEngine.IAUserSession;

namespace IAEngine.IAUserCommand
{
	/// <summary>
	/// A query on a session's cube: three axes of dimension selections (filter, columns, rows) from
	/// which the MDX generator writes the statement, the base command that runs it, and the result.
	/// It also runs the session's DDL (calculated members, named sets), cell write-back and drill
	/// through, and saves and loads its axes as XML.
	/// </summary>
	[ComVisible(true)]
	[ClassInterface(ClassInterfaceType.AutoDual)]
	public class IACommand : IARoot, IIACommand
	{
		/// <summary>
		/// Told when a dimension moves from one axis to another.
		/// </summary>
		public delegate void DimensionMovedAxis(IACommand aCommand, string aDimName, IAAxisConstants srcAxis, IAAxisConstants dstAxis, object hint);

		/// <summary>
		/// The version of the query XML this build writes; while a query loads, __XMLVN holds the
		/// version of the file being read.
		/// </summary>
		internal const int XMLVersion = 5;
		public static int __XMLVN = XMLVersion;

		/// <summary>
		/// The store's Paging option: results are shown a page at a time.
		/// </summary>
		public static bool IsPaging = IAServiceCore.IAService.IsPaging();

		/// <summary>
		/// Rows and columns a page of a new command holds while paging is on.
		/// </summary>
		public const int DefaultPageSize = 50;

		private IASession _theSession;
		private IAAxes _theAxes;
		private IAResult _theResult;
		private IABaseCommand _theBaseCommand;
		private string _theMDXString;
		private string _thePreSubsetMDXString;
		private string _theErrorMessage;
		private bool _selectionOutOfSync = true;
		private bool _noSubset;
		private string _queryName = "";
		private string _queryTitle = "";
		private int _rowPageSize = DefaultPageSize, _columnPageSize = DefaultPageSize;
		private int _onRowPage = 1, _onColumnPage = 1;
		private DimensionMovedAxis _onMoved;

		public IACommand() : base(null)
		{
			_theAxes = new IAAxes(this);
		}

		public IACommand(IARoot sender) : base(sender)
		{
			_theAxes = new IAAxes(this);
		}

		#region session, axes and result

		/// <summary>
		/// A command made without a parent joins the session's chain when the session is set.
		/// </summary>
		public override IASession Session
		{
			get { return _theSession ?? (Parent == null ? null : ((IARoot)Parent).mySession); }
			set
			{
				_theSession = value;
				_theBaseCommand = null;
				if (Parent == null)
					Parent = value;
			}
		}

		public IAAxes Axes { get { return _theAxes; } }

		public IAResult Result { get { return _theResult; } }

		public string MDXString { get { return _theMDXString; } }

		/// <summary>
		/// The server's message when it refused the last query run, or null.
		/// </summary>
		public string ErrorMessage { get { return _theErrorMessage; } }

		/// <summary>
		/// The last SELECT as written before any SUBSET paging was applied.
		/// </summary>
		public string PreSubsetMDXString { get { return _thePreSubsetMDXString; } }

		public bool SelectionOutOfSync
		{
			get { return _selectionOutOfSync; }
			set { _selectionOutOfSync = value; }
		}

		public string QueryName { get { return _queryName; } set { _queryName = value; } }

		public string QueryTitle { get { return _queryTitle; } set { _queryTitle = value; } }

		/// <summary>
		/// The connection string of the session's source.
		/// </summary>
		public string BaseConnectionString
		{
			get { return onConnection().ConnectionString; }
		}

		/// <summary>
		/// True when any of the three axes suppresses empty tuples.
		/// </summary>
		public bool AnyAxisSuppress()
		{
			foreach (IAAxis anAxis in _theAxes)
				if (anAxis.NonEmpty)
					return true;
			return false;
		}

		/// <summary>
		/// A copy that shares the selections and result but runs on its own base command, so a
		/// drill-through or write-back leaves this command's cell set in place.
		/// </summary>
		public IACommand Clone()
		{
			IACommand c = (IACommand)MemberwiseClone();
			c._theBaseCommand = null;
			return c;
		}

		#endregion

		#region execution

		private IACommandDelegate _delegate()
		{
			return new IACommandDelegate(this);
		}

		private string _select(bool wholeAxes)
		{
			_noSubset = wholeAxes;
			try
			{
				IAEngineMDXGenerator g = new IAEngineMDXGenerator(_delegate());
				g.MDX_statement();
				return g.M.MDX_string();
			}
			finally
			{
				_noSubset = false;
			}
		}

		/// <summary>
		/// Builds the SELECT from the axes and runs it; the result is read back into Result.
		/// </summary>
		public bool Execute()
		{
			try
			{
				_theAxes._prepareForExecute();
				_thePreSubsetMDXString = _select(true);
				bool paged = IsPaging && (_rowPageSize > 0 || _columnPageSize > 0);
				return _execute(paged ? _select(false) : _thePreSubsetMDXString, false);
			}
			catch (Exception e)
			{
				IAReport.__e(e, this, IAExceptionCodes.IA_TXT_EX_CMD, "Command - Execute", "Building the query", true);
			}
			return false;
		}

		/// <summary>
		/// Runs an MDX SELECT as given and reads its result; the axes are rebuilt from the
		/// result's dimensions. False when the server refuses it.
		/// </summary>
		public bool ExecuteMDXString(string anMDXString)
		{
			return _execute(anMDXString, true);
		}

		private bool _execute(string anMDXString, bool axesFromResult)
		{
			_theMDXString = anMDXString;
			_theResult = null;
			if (!baseCommand.executeMDX(true, anMDXString, out _theErrorMessage))
				return false;
			_theResult = new IAResult(this);
			_theResult._postExecuteUpdate(axesFromResult);
			_selectionOutOfSync = false;
			return true;
		}

		private bool _runDDL(string aCommandString)
		{
			_theMDXString = aCommandString;
			string error;
			return baseCommand.executeNonQueryMDX(aCommandString, out error);
		}

		private bool _isSessionScope(IA_DDLScopeConstants aScope)
		{
			return aScope != IA_DDLScopeConstants.IA_DDL_SCOPE_GLOBAL;
		}

		public bool CalcMemberCreate(IARoot aCalcMember)
		{
			IAEngineMDXGenerator g = new IAEngineMDXGenerator(_delegate());
			g.MDX_CalcMember_create(aCalcMember);
			return _runDDL(g.M.MDX_string());
		}

		public bool DropCalcMember(IARoot aCalcMember)
		{
			IAEngineMDXGenerator g = new IAEngineMDXGenerator(_delegate());
			if (_isSessionScope(((IACalcMember)aCalcMember).Scope))
				g.MDX_SessionCalcMember_delete(aCalcMember);
			else
				g.MDX_CalcMember_delete(aCalcMember);
			return _runDDL(g.M.MDX_string());
		}

		/// <summary>
		/// Creates the named set from its expression, or from aSet when one is given.
		/// </summary>
		public bool NamedSetCreate(IARoot aNamedSet, IAMemberSet aSet)
		{
			IAEngineMDXGenerator g = new IAEngineMDXGenerator(_delegate());
			g.MDX_NamedSet_create(aNamedSet, aSet);
			return _runDDL(g.M.MDX_string());
		}

		public bool DropNamedSet(IARoot aNamedSet)
		{
			IAEngineMDXGenerator g = new IAEngineMDXGenerator(_delegate());
			if (_isSessionScope(((IANamedSet)aNamedSet).Scope))
				g.MDX_SessionNamedSet_delete(aNamedSet);
			else
				g.MDX_NamedSet_delete(aNamedSet);
			return _runDDL(g.M.MDX_string());
		}

		/// <summary>
		/// Writes the value the result grid holds for update back to the cube (UPDATE CUBE).
		/// </summary>
		public bool SetCellValue(out string error)
		{
			IAEngineMDXGenerator g = new IAEngineMDXGenerator(_delegate());
			g.MDX_SetCellValue();
			_theMDXString = g.M.MDX_string();
			return baseCommand.executeNonQueryMDX(_theMDXString, out error);
		}

		/// <summary>
		/// Runs the DRILLTHROUGH for the cell the result grid holds; the rows are read from
		/// baseCommand.
		/// </summary>
		public bool DrillThrough()
		{
			IAEngineMDXGenerator g = new IAEngineMDXGenerator(_delegate());
			g.MDX_Drill_Through();
			return DrillThrough(g.M.MDX_string());
		}

		/// <summary>
		/// Runs a drill-through statement as given.
		/// </summary>
		public bool DrillThrough(string aDrillMDX)
		{
			_theMDXString = aDrillMDX;
			string error;
			return baseCommand.executeMDX(false, aDrillMDX, out error);
		}

		#endregion

		#region axes and events

		public void MoveDimension(string aDimName, IAAxisConstants anAxis, int anIndex, object hint = null)
		{
			_theAxes.MoveDimension(aDimName, anAxis, anIndex);
		}

		public void MoveDimSelection(IADimSelection aDimSelection, IAAxisConstants anAxis, int anIndex)
		{
			_theAxes.MoveDimSelection(aDimSelection, anAxis, anIndex);
		}

		/// <summary>
		/// The form the dimension selector calls, with a hint as MoveDimension takes.
		/// </summary>
		public void MoveDimSelection(IADimSelection aDimSelection, IAAxisConstants anAxis, int anIndex, object hint)
		{
			MoveDimSelection(aDimSelection, anAxis, anIndex);
		}

		public void RegisterOnMoved(DimensionMovedAxis byMethod)
		{
			_onMoved += byMethod;
		}

		public void UnRegisterOnMoved(DimensionMovedAxis byMethod)
		{
			_onMoved -= byMethod;
		}

		/// <summary>
		/// Drops every registered listener (013 calls it when it lets go of the command).
		/// </summary>
		public void UnRegisterOnMoved()
		{
			_onMoved = null;
		}

		internal void DimensionDidMove(string aDimName, IAAxisConstants fromAxis, IAAxisConstants toAxis)
		{
			_selectionOutOfSync = true;
			if (_onMoved != null)
				_onMoved(this, aDimName, fromAxis, toAxis, null);
		}

		internal void DimSelectionDidChange(IAAxis onAxis, IADimension aDimension, object hint)
		{
			_selectionOutOfSync = true;
		}

		internal override void _onSelectChange()
		{
			_selectionOutOfSync = true;
		}

		#endregion

		#region paging

		/// <summary>
		/// Rows (or columns) per page while IsPaging is on; 0 leaves that axis whole. The sizes are
		/// kept with the saved command.
		/// </summary>
		public int RowPageSize { get { return _rowPageSize; } set { _rowPageSize = value; _onRowPage = 1; } }
		public int ColumnPageSize { get { return _columnPageSize; } set { _columnPageSize = value; _onColumnPage = 1; } }

		public int OnRowPage() { return _onRowPage; }
		public int OnColumnPage() { return _onColumnPage; }
		public void AdvanceToRowPage(int aPage) { _onRowPage = Math.Max(1, aPage); _selectionOutOfSync = true; }
		public void AdvanceToColumnPage(int aPage) { _onColumnPage = Math.Max(1, aPage); _selectionOutOfSync = true; }
		public void AdvanceRows() { if (_isFullPage(IAAxisConstants.AXIS_ROWS, _rowPageSize)) AdvanceToRowPage(_onRowPage + 1); }
		public void AdvanceColumns() { if (_isFullPage(IAAxisConstants.AXIS_COLUMNS, _columnPageSize)) AdvanceToColumnPage(_onColumnPage + 1); }

		/// <summary>
		/// Only a full page of a paged axis can have a page after it.
		/// </summary>
		private bool _isFullPage(IAAxisConstants anAxis, int aPageSize)
		{
			return IsPaging && aPageSize > 0 && _theResult != null && _theResult.ResultAxes[anAxis].ResultCoordinates.Count >= aPageSize;
		}
		public void BackStepRows() { AdvanceToRowPage(_onRowPage - 1); }
		public void BackStepColumns() { AdvanceToColumnPage(_onColumnPage - 1); }
		/// <summary>
		/// True when there are pages before the current one (022 asks before stepping back).
		/// </summary>
		public bool PreviousRows() { return _onRowPage > 1; }
		public bool PreviousColumns() { return _onColumnPage > 1; }
		public void ResetToStartRow() { AdvanceToRowPage(1); }
		public void ResetToStartColumn() { AdvanceToColumnPage(1); }

		/// <summary>
		/// True when the axis is paged, so the generator wraps it in SUBSET.
		/// </summary>
		internal bool Subset(IAAxisConstants anAxis)
		{
			int at, len;
			Subset(anAxis, out at, out len);
			return len > 0;
		}

		internal void Subset(IAAxisConstants anAxis, out int at, out int len)
		{
			len = _noSubset || !IsPaging ? 0 : anAxis == IAAxisConstants.AXIS_ROWS ? _rowPageSize : anAxis == IAAxisConstants.AXIS_COLUMNS ? _columnPageSize : 0;
			at = len * ((anAxis == IAAxisConstants.AXIS_ROWS ? _onRowPage : _onColumnPage) - 1);
		}

		/// <summary>
		/// True while the whole query (without SUBSET) is written to count the pages.
		/// </summary>
		internal bool IsPageCounting()
		{
			return _noSubset;
		}

		#endregion

		#region XML

		public void SaveXML(string toFile)
		{
			IAXmlWriter w = new IAXmlWriter(toFile);
			_xmlsave(w);
			w._close();
		}

		public IAErrorBlock LoadXML(string aFile, bool checkAll)
		{
			IAXmlReader r = new IAXmlReader(aFile);
			IAErrorBlock result = _LoadXML(r);
			r._close();
			return result;
		}

		public IAErrorBlock LoadXML(string aString)
		{
			return _LoadXML(new IAXmlReader(aString, true));
		}

		internal IAErrorBlock _LoadXML(IAXmlReader _xmlr)
		{
			IAErrorBlock _errors = new IAErrorBlock(this);
			_xmlload(_xmlr, _errors);
			return _errors.Count == 0 ? null : _errors;
		}

		internal void _xmlsave(IAXmlWriter _xmlw)
		{
			_xmlw._node("Command", "version", XMLVersion.ToString());
			_xmlw._attr("Query", "name", _queryName);
			_xmlw._attr("Title", "text", _queryTitle);
			_xmlw._attr("Paging", "rows", _rowPageSize.ToString(), "columns", _columnPageSize.ToString());
			_theAxes._xmlsave(_xmlw);
			_xmlw._end();
		}

		/// <summary>
		/// A file without a version is read as version 0.
		/// </summary>
		internal void _xmlload(IAXmlReader _xmlr, IAErrorBlock _errors)
		{
			string s;
			__XMLVN = _xmlr._match("Command", "version", out s) ? Convert.ToInt32(s) : 0;
			try
			{
				if (_xmlr._match("Query", "name", out s)) _queryName = s;
				if (_xmlr._match("Title", "text", out s)) _queryTitle = s;
				string rows, columns;
				if (_xmlr._match_multi("Paging", "rows", out rows, "columns", out columns))
				{
					_rowPageSize = Convert.ToInt32(rows);
					_columnPageSize = Convert.ToInt32(columns);
				}
				_theAxes = new IAAxes(this);
				_theAxes._xmlload(_xmlr, _errors);
				_selectionOutOfSync = true;
			}
			finally
			{
				__XMLVN = XMLVersion;
			}
		}

		#endregion

		#region chain of responsibility

		internal override IACommand myCommand { get { return this; } }

		internal override IAAxes myAxes { get { return _theAxes; } }

		internal override IASession mySession { get { return Session; } }

		internal override IABaseCommand baseCommand
		{
			get
			{
				if (_theBaseCommand == null)
					_theBaseCommand = new IABaseCommand(baseSession);
				return _theBaseCommand;
			}
		}

		#endregion
	}
}
