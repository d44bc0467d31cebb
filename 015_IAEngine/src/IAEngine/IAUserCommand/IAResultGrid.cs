/*
 * Exposes a loaded query result as a COM-visible grid, passing cell, header, property and grid
 * reads straight to baseCommand and keeping a little state of its own. The grid shape, cell tuples
 * and drill-through rows arrive through load delegates: a baseCommand call is handed one of the
 * support functions, which puts each array it receives into a field. Writeback stores the target
 * tuple, value, allocation and MDX in fields, then runs SetCellValue on a clone of myCommand, and
 * the stored values are exposed through read-only properties. Drill-through fills a fresh record
 * set from a cloned command and closes that command's record set before returning.
 */
using System;
using System.Data;
using Microsoft.AnalysisServices.AdomdClient;
using IAEngine.IAUserSession;
using IAEngine.IAEngineEnum;

namespace IAEngine.IAUserCommand
{
    [System.Runtime.InteropServices.ComVisible(true), System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)]
    public class IAResultGrid : IARoot, IIAResultGrid
    {
        /// <summary>
        /// Set only by __delegate_fetch_Grid; index 1 is read as the column count and index 2 as
        /// the row count. It stays null when the grid is not loaded, and then every shape query
        /// throws a NullReferenceException.
        /// </summary>
        private int[] _theGridShape;
        private IARecordSet _theRecordSet;
        private IAMemberSet _theDrillSet;
        private IACellProperties _theCellProperties;

        private IAAllocationConstants _theAlloc;
        private String _theAllocMDX;
        private Object _theUpdateValue;
        private IAMemberSet _theCellTuple;
        private int _theDrillMaxRows;
        private int _theFirstRowSet = 0;

        /// <summary>
        /// Parameterless constructor with a null sender; it loads neither the grid shape nor the
        /// cell properties.
        /// </summary>
        public IAResultGrid()
            : base(null)
        {

        }

        public IAResultGrid(IARoot sender, bool loadGrid) : base (sender) 
        {
            // Passing false skips loading, so the shape-based members and _theCellProperties are
            // unusable on this instance.
            if (loadGrid)
            {
                // __delegate_fetch_Grid takes the first element of the array it receives as the
                // grid shape.
                baseCommand.GetResultGrid(new IABase.LoadDelegate(__delegate_fetch_Grid));
                _theCellProperties = new IACellProperties(this);
            }
        }
        public IAResultGrid(IARoot sender)
            : this(sender, true)
        {

        }             

        public Object GetObject(Int32 onRow, Int32 onCol, out IADataStatusConstants aStatus)
        {
            return baseCommand.GetObject(onRow, onCol, out aStatus);
        }

        public double GetValue(Int32 onRow, Int32 onCol, out IADataStatusConstants aStatus)
        {
            return baseCommand.GetValue(onRow, onCol, out aStatus);
        }

        public String GetFormattedValue(Int32 onRow, Int32 onCol, out IADataStatusConstants aStatus) 
        {
            return baseCommand.GetFormattedValue(onRow, onCol, out aStatus);
        }

        public Object[,] GetGrid(String s_for_null)
        {
            return baseCommand.GetGrid(s_for_null);           
        }

        public String[,] GetRowHeaders(Boolean willEliminateDups)
        {
            return baseCommand.GetRowHeaders(willEliminateDups);
        }

        public String[,] GetColumnHeaders(Boolean willEliminateDups)
        {
            return baseCommand.GetColumnHeaders(willEliminateDups);
        }

        public void SetLeafValue(int onRow, int onCol, Object aValue)
        {
            // This is an unboxing cast, so aValue must be a boxed double; a boxed int or a string
            // throws InvalidCastException before the session flag is set.
            baseCommand.SetValue(onRow, onCol, (Double)aValue);
            mySession.CellValuesChanged = true;
        }

        /// user calls this function to start update process
        ///	the input is the cell tuple, the new value and allocation info
        ///   the result of this function will be generating an UPDATE script
        public Boolean SetValue(IAMemberSet	cellTuple, Object aValue, IAAllocationConstants anAlloc, String aMDX, Object hint, out String error)
        {
            // These fields are written before anything that can fail, so the update properties
            // report the last attempt even when the update itself fails.
            _theAlloc = anAlloc;
            _theAllocMDX = aMDX;
            _theUpdateValue = aValue;
            _theCellTuple = cellTuple;
            _theCellTuple.Tuple = true;
            // Stays null on success; each catch below replaces it with the exception message.
            error = null;

            try
            {
		        // The outer catch covers a failing Clone and the inner catch covers a failing
		        // SetCellValue; both are reported and fall through to return false.
		        IACommand	cmdUpdate = myCommand.Clone(); 	
                try 
                {
                     Boolean b_Success = cmdUpdate.SetCellValue(out error);

                    if (b_Success)
                    {
                        // The session is flagged only when SetCellValue reports success.
                        mySession.CellValuesChanged = true;
                    }

                    return b_Success;
		        } 
		        catch (Exception	e1)
                {
                    IAReport.__e(e1, this, IAEngineEnum.IAExceptionCodes.IA_TXT_EX_UPDATE, "Grid - Set Cell to Value", "Generate UPDATE MDX", false);
                    error = e1.Message;                      
                }
                    
	        } 
	        catch (Exception	e2) 
            {
                IAReport.__e(e2, this, IAEngineEnum.IAExceptionCodes.IA_TXT_EX_CLONE, "Grid - Set Cell to Value", "Cloning command", false);
                error = e2.Message;
	        }          
            
            return false;
        }
        
        /// set the value of the cell at the given row and column
        public Boolean SetValue(Int32 onRow, Int32 onCol, Object aValue, IAAllocationConstants anAlloc, String aMDX, Object hint)
        {
            // The error text from the other overload is dropped here, so the caller sees only the
            // Boolean result.
            String error = null;
            // A fresh set is needed because __delegate_get_CellTuple appends one member per array
            // that GetCellTuple hands back.
            _theCellTuple  = new IAMemberSet(this);
            baseCommand.GetCellTuple(onRow, onCol, new IABase.LoadDelegate(__delegate_get_CellTuple));            
            return SetValue(_theCellTuple, aValue, anAlloc, aMDX, hint, out error);
        }

        /// return the cell tuple which is set by setValue. 
        public Object UpdateTuple
        {
            get
            {
                return 	_theCellTuple;
            }
        }

        /// return the update value which is set by setvalue - in String form
        public String UpdateValue
        {
            get
            {
                // This throws if SetValue has not stored a value yet. The value goes into the
                // UPDATE CUBE statement, so a number is written with the invariant culture's point.
                return ((IConvertible)_theUpdateValue).ToString(System.Globalization.CultureInfo.InvariantCulture);
            }
        }

        /// return the allocation which is set by setvalue
        public IAAllocationConstants Allocation
        {
            get
            {
                return _theAlloc;
            }
        }

        /// return the MDX Expression which is set by setvalue
        public String AllocationExpression
        {
            get
            {
                return _theAllocMDX;
            }
        }
       
        public Int32 CoordinateCount(int anAxis)
        {
            // anAxis indexes the shape array directly; a value outside it throws
            // IndexOutOfRangeException.
            return _theGridShape[anAxis];
        }
        public bool HasRows()
        {
            return _theGridShape[2] > 0 ? true : false;
        }
        public bool HasColumns()
        {
            return _theGridShape[1] > 0 ? true : false;
        }

        public bool MoreRowsThan(int anInterval)
        {
            // An interval of zero means no limit and gives false. With 120 rows, an interval of 50
            // gives true and an interval of 120 gives false.
            return(anInterval != 0 && _theGridShape[2] > anInterval);
        }

        public bool MoreColumnsThan(int anInterval)
        {
            return (anInterval != 0 && _theGridShape[1] > anInterval);
        }

        public Int32 ResultRowCount
        {
            get
            {
                return _theGridShape[2];
            }
        }

       
        public Object GetCellProperty(int onRow, int onCol, IACellPropConstants aProp)
        {
            return baseCommand.GetCellProperty(onRow, onCol, aProp);
        }

        /// get record set for this cell
        public IARecordSet GetDrillThrough(int onRow, int onCol, int maxRows)
        {
            IACommand drillCmd = null;

            // Each call replaces both sets, so a record set returned by an earlier call is left as
            // it was and is no longer referenced here.
            _theRecordSet = new IARecordSet(this);
            _theDrillSet = new IAMemberSet(this);
            _theDrillSet.Tuple = true;
            _theDrillMaxRows = maxRows;
            // The cell's members go into _theDrillSet before the command is cloned, so
            // DrillSetName can read them afterwards.
            baseCommand.GetCellTuple(onRow, onCol, new IABase.LoadDelegate(__delegate_get_DrillCell));                
            
            try
            {
                drillCmd = myCommand.Clone();
                try
                {
                    // Fields are loaded before rows, so AddField always runs ahead of AddRow on
                    // the new record set.
                    drillCmd.DrillThrough();

                    drillCmd.baseCommand.GetDrillThroughFields(new IABase.LoadDelegate(__delegate_get_Fields));
                    drillCmd.baseCommand.GetDrillThrough(new IABase.LoadDelegate(__delegate_get_Drill));
                }
                catch (Exception cloneDrn)
                {
                    IAReport.__e(cloneDrn, this, IAEngineEnum.IAExceptionCodes.IA_TXT_EX_DRILL, "Grid - Drill Through", "Get record set", true);
                }                  

            }
            catch (Exception exn2)
            {
                IAReport.__e(exn2, this, IAEngineEnum.IAExceptionCodes.IA_TXT_EX_CLONE, "Grid - Drill Through", "Cloning command", true);
            }
            finally
            {
                //close beforre we leave
                if (drillCmd != null)
                {
                    // This runs whenever the clone exists, including after a failed drill-through,
                    // so the clone's record set is never left open.
                    drillCmd.baseCommand.CloseRecordSet();
                }
            }

            // After a failure this returns the empty or partly filled record set instead of null.
            return _theRecordSet;
        }
        /// get record set for this cell using Custom Drill MDX
        public IARecordSet GetDrillThrough(string drillMDX, int onRow, int onCol, int maxRows)
        {   
            IACommand drillCmd = null;

            _theRecordSet = new IARecordSet(this);
            _theDrillSet = new IAMemberSet(this);
            _theDrillSet.Tuple = true;
            _theDrillMaxRows = maxRows;
            baseCommand.GetCellTuple(onRow, onCol, new IABase.LoadDelegate(__delegate_get_DrillCell));

            try
            {
                drillCmd = myCommand.Clone();
                try
                {
                    // This differs from the other overload only here: the clone drills through
                    // with the caller's MDX.
                    drillCmd.DrillThrough(drillMDX);

                    drillCmd.baseCommand.GetDrillThroughFields(new IABase.LoadDelegate(__delegate_get_Fields));
                    drillCmd.baseCommand.GetDrillThrough(new IABase.LoadDelegate(__delegate_get_Drill));
                }
                catch (Exception cloneDrn)
                {
                    IAReport.__e(cloneDrn, this, IAEngineEnum.IAExceptionCodes.IA_TXT_EX_DRILL, "Grid - Drill Through", "Get record set", true);
                }

            }
            catch (Exception exn2)
            {
                IAReport.__e(exn2, this, IAEngineEnum.IAExceptionCodes.IA_TXT_EX_CLONE, "Grid - Drill Through", "Cloning command", true);
            }
            finally
            {
                //close beforre we leave
                if (drillCmd != null)
                {
                    drillCmd.baseCommand.CloseRecordSet();
                }
            }
            
            return _theRecordSet;
        }

        public int DrillMaxRows
        {
            get
            {
                return _theDrillMaxRows;
            }
        }

        public int FirstRowSet
        {
            get
            {
                return _theFirstRowSet;
            }

            set
            {
                _theFirstRowSet = value;
            }
        }

        public string DrillSetName(int anIndex)
        {
            // An index at or past the end of the drill set yields null instead of an exception.
            if (anIndex >= _theDrillSet.Count)
            {
                return null;
            }

            // Each element is cast to IAMember, as added by __delegate_get_DrillCell.
            return ((IAMember)_theDrillSet[anIndex]).UniqueName;        
        }

        #region Support Function

        internal void __delegate_fetch_Grid(Object[] a)
        {
            // a[0] must be an int array, or the cast throws InvalidCastException.
            _theGridShape = (int[])a[0];
        }

        internal void __delegate_get_Drill(Object[] a)
        {           
            // Each array delivered by GetDrillThrough becomes one row of the current record set.
            _theRecordSet.AddRow(a);
        }

        internal void __delegate_get_Fields(Object[] a)
        {
            _theRecordSet.AddField(a);       
        }


        internal void __delegate_get_DrillCell(Object[] a)
        {
            // Each array is one member of the drilled cell's tuple, appended in the order it is
            // delivered.
            _theDrillSet.Add(new IAMember(_theDrillSet, a));
        }

        internal void __delegate_get_CellTuple(Object[] a)
        {
            // Appends to the set created by the row-and-column SetValue overload just before
            // GetCellTuple is called.
            _theCellTuple.Add(new IAMember(_theCellTuple, a));
        }

        #endregion
      
    }
}
