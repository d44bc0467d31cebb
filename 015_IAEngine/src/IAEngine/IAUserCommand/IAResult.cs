using System;
using System.Runtime.InteropServices;
using IAEngine;
namespace IAEngine.IAUserCommand {
    /// <summary>
    /// AutoDual exposes this class's public members, inherited ones included, to COM clients as a
    /// dual interface.
    /// </summary>
    [ClassInterface(ClassInterfaceType.AutoDual)]
    [ComVisible(true)]
    public class IAResult: IARoot, IIAResult {
        private IAResultAxes _theAxes;
        private IAResultGrid _theGrid;
        /// <summary>
        /// Leaves both axes and grid null, so the query methods return false and SetCellValue
        /// fails.
        /// </summary>
        public IAResult():base(null) {
        }
        /// <summary>
        /// Constructor. Fetches both axis and grid results from the datasource
        /// </summary>
        public IAResult(IARoot sender, bool _fetch_all, bool _fetch_grid): base(sender) {
            // Without _fetch_all the axes stay null; the null checks below depend on this.
            if (_fetch_all) {
                _theAxes = new IAResultAxes(this);
                _theAxes.CheckValidDimensions();
            }
            // The grid is always built; _fetch_grid only controls whether it fetches cell data.
            _theGrid = new IAResultGrid(this, _fetch_grid );
        }
        public IAResult(IARoot sender, bool _fetch_all):this(sender, _fetch_all, true) {
        }
        public IAResult(IARoot sender):this(sender, true, true) {
        }
        /// <summary>
        /// Exposes the list of axes and the query that was used to construct them.
        /// </summary>
        public IAResultAxes ResultAxes {
            get { return _theAxes; }
        }
        /// <summary>
        /// Exposes the grid and the query that was used to construct it.
        /// </summary>
        public IAResultGrid ResultGrid {
            get { return _theGrid; }
        }
        /// <summary>
        /// Sets the value of a cell through the result grid.
        /// </summary>
        public bool SetCellValue(global::IAEngine.IAUserSession.IAMemberSet aTuple, object aValue, IAEngineEnum.IAAllocationConstants anAlloc, string aMDX, object hint, out string error) {
            // Set first so the out parameter is assigned on the early return; SetValue overwrites
            // it otherwise.
            error = "Internal error - bad result structure";
            if (_theGrid == null) {
                return false;
            }
            return _theGrid.SetValue(aTuple, aValue, anAlloc, aMDX, hint, out error);
        }

        /// <summary>
        /// Determines whether the result has any data on the rows.
        /// </summary>
        public bool HasRows() {
            if (_theGrid == null) {
                return false;
            }
            return _theGrid.HasRows();
        }
        /// <summary>
        /// Determine whether the result has any data on the columns.
        /// </summary>
        public bool HasColumns() {
            if (_theGrid == null) {
                return false;
            }
            return _theGrid.HasColumns();
        }
        /// <summary>
        /// Determines whether the result has more rows than a given interval 
        /// </summary>
        public bool MoreRowsThan(int anInterval) {
            // Side effect: the axes are limited to the row page size even when the grid is null.
            if (_theAxes != null) {
                _theAxes.LimitToRowPageInterval(anInterval);
            }
            if (_theGrid == null) {
                return false;
            }
            return _theGrid.MoreRowsThan(anInterval);
        }
        /// <summary>
        /// Determine whether the result has more columns than a given interval.
        /// </summary>
        public bool MoreColumnsThan(int anInterval) {
            if (_theAxes != null) {
                _theAxes.LimitToColumnPageInterval(anInterval);
            }
            if (_theGrid == null) {
                return false;
            }
            return _theGrid.MoreColumnsThan(anInterval);
        }
        internal void _postExecuteUpdate(bool forceIt) {
            // Requires axes, so only valid after construction with _fetch_all true.
            _theAxes._postExecuteUpdate(forceIt);
        }
        internal void _postExecute(Type aType, global::IAEngine.IABase.LoadDelegateObject byMethod) {
            // Exact type match only, so subclasses are passed on to the axes.
            if (this.GetType() == aType) {
                byMethod(this);
                return;
            }

            _theAxes._postExecute(aType, byMethod);
        }
    }
}
