/*
 * Runs MDX statements for one session through the ValmeVex.AdomdProxy layer and reads back the
 * result: it keeps the last cell set or data reader and exposes its axes, positions, members,
 * cells and drill-through rows. The execute methods store their result in the shared _theCellset
 * or _theRecordset field, so a successful execute must come before any reader method, and the next
 * execute replaces the previous result. Members usually leave as twelve-slot object arrays, either
 * returned in arrays and headers or handed one at a time to IABase load delegates. Out-of-bounds
 * coordinates and over-long MDX throw IAException before any work starts, while most other
 * failures are packed into an error array for IAReport or swallowed with a default result.
 */
using System;
using System.Collections;
using System.Text;
using System.Text.RegularExpressions;
using System.Data;
using Microsoft.AnalysisServices.AdomdClient;
using IAEngine;
using IAEngine.IAEngineEnum;
using IAEngine.IAEngineRx;
using ValmeVex.AdomdProxy;

namespace IAEngine
{
    /// <summary>
    /// Lifecycle: construct with a session, execute (Open is called internally), read results
    /// through the accessors, then Close. One instance holds one command object and one current
    /// result of each kind, so callers that need two live results at once need two instances.
    /// </summary>
    internal class IABaseCommand
    {
        /// <summary>
        /// CellSet may be returned by a command using IA_MD or on xecuting an MDX string.
        /// This property provides access to the CellSet.
        /// FilterAxis, Axes[0] is columns and Axes[1] is rows if any.
        /// CellSet provides the position of the Cell based on coordinates.
        /// CellSet provides an enumerator for each cell on the grid quadrant.
        /// Other cell sets may be accessed through corresponding value.
        /// </summary>
        internal ValmeVex.AdomdProxy.BICellSet TheCellSet { get { return _theCellset; } }
        
        /// <summary>
        /// Each IABaseCommand object may relate to multiple recordsets depending on how many
        /// MDX strings where executed on an instance of IABaseCommand.  This property will
        /// hold the last executed record-set if any.
        /// </summary>
        internal ValmeVex.AdomdProxy.BIAdomdDataReader TheReader { get { return _theRecordset; } }
        
        /// <summary>
        /// Internal private declarations to support interaction with the DLL
        /// low level objects
        /// </summary>
        private ValmeVex.AdomdProxy.BICellSet _theCellset;
        /// <summary>
        /// Set only by executeMDX with forCells false, and read by GetDrillThroughFields and
        /// GetDrillThrough. Executing for cells leaves this field unchanged, so it can still hold
        /// an older reader. Close drops the reference and CloseRecordSet closes the reader.
        /// </summary>
        private ValmeVex.AdomdProxy.BIAdomdDataReader _theRecordset;
        /// <summary>
        /// Created lazily by Open and reused by each execute method except ExecuteMdx and TestMDX,
        /// which build their own command. CommandText and Connection are overwritten on every use.
        /// Close disposes it and sets it to null, so the next Open builds a fresh one.
        /// </summary>
        private ValmeVex.AdomdProxy.BICommand _command;
        /// <summary>
        /// Supplies cubeDef, SessionID, the base connection and the schema connection. Most methods
        /// below call its checkActiveSession first, before touching any result.
        /// </summary>
        private IABaseSession _theSession;

        /// <summary>
        /// Upper bound on the character count (string Length) of MDX accepted by executeMDX and
        /// ExecuteMdx. It is a static, writable field, so any change applies to every instance at
        /// once.
        /// </summary>
        internal static int _LIMIT_MDX_STRING_LENGTH = 256000;
        /// <summary>
        /// Closes the record-set and releases the command
        /// </summary>
        internal void Close()
        {
            // The cell set is closed before its reference is dropped. The reader is only
            // dereferenced here; CloseRecordSet is the member that closes it.
            if (_theCellset != null) _theCellset.Close();
            _theCellset = null;
            _theRecordset = null;
            if (_command != null)
            {
                try
                {
                    // Any exception from Dispose is swallowed so that Close always completes, and
                    // the finally block nulls the field either way.
                    _command.Dispose();
                }
                catch
                {
                }
                finally
                {
                    _command = null;
                }
            }
        }
        
        /// <summary>
        /// Open a report command
        /// </summary>
        internal void Open()
        {
            // Idempotent: a command is built only when none exists. It is bound to the session's
            // cube definition at that moment, so a later change of cubeDef takes effect only after
            // Close.
            if (_command == null)
            {
                _command = new ValmeVex.AdomdProxy.BICommand(_theSession.cubeDef);
            }
        }

        internal IABaseCommand(IABaseSession aSession)
        {
            _theSession = aSession;
        }
        ~IABaseCommand()
        {
        }
        /// <summary>
        /// Executes an MDX Query or test a string passed from an external tool
        /// </summary>
        /// <param name="aMDXString">String to be executed</param>
        /// <returns>the result of the test</returns>
        internal bool executeMDX(string aMDXString)
        {
            string error;
            // Convenience form that always asks for a cell set and discards the error text.
            // Failure shows only as a false result.
            return executeMDX(true, aMDXString, out error, true);
        }
        internal bool executeMDX(bool forCells, string aMDXString, out string error)
        {
            // Passes quiet as false; forCells picks between a cell set (true) and a data reader
            // (false).
            return executeMDX(forCells, aMDXString, out error, false);
        }
        internal bool executeSchemaMDX(string aDimName, string aMDXString)
        {
            try
            {
                // Uses the shared command but with the schema connection for aDimName rather than
                // the session's base connection. It stores a cell set just like a normal query.
                _theSession.checkActiveSession();
                Open();
                _command.CommandText = aMDXString;
                _command.Connection = _theSession.schemaConnection(aDimName);
                _theCellset = _command.ExecuteCellSet();
                return (true);
            }
            catch
            {
                // Any failure clears the current cell set and returns false with no error detail,
                // so IsValidGrid reports false afterwards.
                _theCellset = null;
                return false;
            }

        }

        internal bool executeMDX(bool forCells, string aMDXString, out string error, bool quiet)
        {
            bool theResult = false;
            ValmeVex.AdomdProxy.BIConnection conn = null;
            error = null;
            // Check the query string for any nasties
            if (aMDXString.Length > _LIMIT_MDX_STRING_LENGTH)
            {
                // The length check runs before the try block, so the IAException thrown here
                // reaches the caller and is never turned into a false result. For example, a
                // 256001-character string throws at once and nothing is sent to the server.
                object[] aParams = { null,
                            this,  
                            IAExceptionCodes.IA_TXT_ERR_MDX_TOO_LONG,
                          "IABaseCommand - ExecuteMDX",
                          "Command too long"};
                throw new IAException(aParams, "MDX Command String - command too long");
            }
            try
            {
                // Order matters: check the session, make sure the command exists, then set its
                // text and connection before executing.
                _theSession.checkActiveSession();
                Open();
                _command.CommandText = aMDXString;
                // The connection comes from the session's base connection and is keyed by the
                // session ID. It is not opened or closed here; its lifetime belongs to the
                // session.
                conn = _theSession.baseConnection.getConnection(_theSession.SessionID);
                _command.Connection = conn;
                if (forCells)
                {
                    // Execute(true) is cast to a cell set and Execute(false) to a data reader
                    // below. The result is true only when the proxy returns a non-null object of
                    // that kind.
                    _theCellset = (ValmeVex.AdomdProxy.BICellSet)_command.Execute(forCells);
                    theResult = _theCellset != null;
                }
                else
                {
                    // Only the reader field changes here; a previous cell set stays in
                    // _theCellset.
                    _theRecordset = (ValmeVex.AdomdProxy.BIAdomdDataReader)_command.Execute(forCells);
                    theResult = _theRecordset != null;
                }
            }
            catch (System.Exception e)
            {
                object[] anError = { e,
                                        this,
                                        IAExceptionCodes.IA_TXT_EX_CMD,
                                        "BaseCommand",
                                        "Obtain a result from mdx",
                                        false };
                // The array holds the exception, this command, the error code, a source label, a
                // description and false. If the IAReport call returns, the method reports failure
                // and passes the exception message out through error.
                IAReport.__e(anError);
                theResult = false;
                error = e.Message;
            }
                return theResult;
        }
        internal void ExecuteMdx(string mdx)
        {
            // Check the query string for any nasties
            if (mdx.Length > _LIMIT_MDX_STRING_LENGTH)
            {
                // Same length rule as executeMDX, and it is thrown before the connection is
                // fetched.
                object[] aParams = { null,
                            this,  
                            IAExceptionCodes.IA_TXT_ERR_MDX_TOO_LONG,
                          "IABaseCommand - ExecuteMDX",
                          "Command too long"};
                throw new IAException(aParams, "MDX Command String - command too long");
            }
            // The connection is fetched outside the try. There is no session check and no catch,
            // so every failure, including this lookup, propagates to the caller.
            ValmeVex.AdomdProxy.BIConnection conn = _theSession.baseConnection.getConnection(_theSession.SessionID);
            try
            {
                // Uses a one-off command instead of the shared _command. The using block disposes
                // it once the cell set is stored, and the cell set outlives the command.
                using (var command = new BICommand(mdx, conn, _theSession.cubeDef))
                {
                    _theCellset = (ValmeVex.AdomdProxy.BICellSet)command.ExecuteCellSet();
                }
            }
            finally
            {
            }
        }
        internal bool executeNonQueryMDX(string aCommandString, out string error)
        {
            bool theResult = false;
            error = null;
            ValmeVex.AdomdProxy.BIConnection conn = null;
            try
            {
                // Same setup as executeMDX, but ExecuteNonQuery returns no result, so neither
                // _theCellset nor _theRecordset changes.
                _theSession.checkActiveSession();
                Open();
                conn = _theSession.baseConnection.getConnection(
                    _theSession.SessionID);
                _command.CommandText = aCommandString;
                _command.Connection = conn;
                _command.ExecuteNonQuery();
                theResult = true;
            }
            catch (AdomdErrorResponseException e) { throw e; }
            catch (System.Exception e)
            {
                // Server error responses (AdomdErrorResponseException) are rethrown by the catch
                // above. Every other exception is reported, and if that call returns the method
                // yields false with the message in error.
                object[] anError = { e,
                                        this,
                                        IAExceptionCodes.IA_TXT_EX_CMD,
                                        "BaseCommand",
                                        "Non Query MDX Fails",
                                        false };
                IAReport.__e(anError);
                theResult = false;
                error = e.Message;
            }
            return theResult;
        }

        internal static bool TestMDX(IABaseSession aSession, string aMDXTest, out string aResult)
        {
            ValmeVex.AdomdProxy.BIConnection conn = null;
            try
            {
                // Static, and independent of any command instance. It opens a private connection
                // from the session's provider and connect string instead of the session-keyed
                // connection, so its result never touches _theCellset or _theRecordset.
                conn = new ValmeVex.AdomdProxy.BIConnection(ValmeVex.AdomdProxy.Utilities.GetADOMDTypeFromProvider(aSession.baseConnection.Provider),
                    aSession.baseConnection.connectString);
                conn.Open();
                using (ValmeVex.AdomdProxy.BICommand aCommand = new ValmeVex.AdomdProxy.BICommand(aMDXTest, conn, aSession.cubeDef))
                {
                    // The statement is run as a non-query purely to see whether the server accepts
                    // it. Success gives true with aResult null, and any exception gives false with
                    // its message in aResult.
                    aCommand.ExecuteNonQuery();
                    aResult = null;
                }
                return true;
            }
            catch (System.Exception e)
            {
                aResult = e.Message;
                return false;
            }
            finally
            {
                // The private connection is closed on both paths; conn stays null only when the
                // connection constructor itself failed.
                if (conn != null) conn.Close(false);
            }
        }

        /// <summary>
        /// Axis (es) - within cellset
        /// </summary>
        /// <param name="byMethod"></param>
        internal void GetResultAxes(IABase.LoadDelegate byMethod)
        {
            try
            {
                _theSession.checkActiveSession();
                // The delegate receives a one-element array holding Axes.Count. The filter axis is
                // reached separately, through index -1 in GetResultAxis.
                byMethod(new object[] { _theCellset.Axes.Count });
            }
            catch (System.Exception e)
            {
                object[] aParams = { e,
                            this,
                            IAExceptionCodes.IA_TXT_EX_RESAS,
                                        "BaseCommand",
                                        "Getting result axes",
                                        true };
                IAReport.__e(aParams);
            }
        }
        /// <summary>
        /// Individual Axis may be loaded - axis is returned by resultAxes
        /// -1 is used for (column major) Slicer Axis | (row major) Filter Axis
        /// 0 is used for Axis One | (column major) Slicer Axis | (row major) Columns
        /// 1 is used for Axis One | (column major) Slicer Axis | (row major) Columns
        /// </summary>
        /// <param name="byMethod"></param>
        /// <param name="anIndex"></param>
        internal void GetResultAxis(IABase.LoadDelegate byMethod, int anIndex)
        {
            _theSession.checkActiveSession();
            // Only the upper bound is tested, and the IAException is thrown outside the try. An
            // index of -1 passes this check and selects the filter axis below.
            if (anIndex >= _theCellset.Axes.Count)
            {
                object[] aParams = { null,
                                       this,
                                       IAExceptionCodes.IA_TXT_ERR_INDX,
                             "BaseCommand - results",
                             "Getting result axis"};
                throw new IAException(aParams, "Index out of range");
            }
            try
            {
                // -1 maps to FilterAxis; any other index goes into Axes. With two axes, 0 and 1
                // are valid and 2 throws above.
                ValmeVex.AdomdProxy.BIAxis anAxis = (anIndex == -1 ? _theCellset.FilterAxis : _theCellset.Axes[anIndex]);
                // The delegate gets {axis, name}. If the filter axis is null, the name is
                // "AXIS_FILTER" and the axis slot is null; a null regular axis gets a null name.
                byMethod(new object[2] { anAxis,
                                         (anAxis != null ? anAxis.Name : ((anIndex == -1) ? "AXIS_FILTER" : null))
                });
            }
            catch (System.Exception e)
            {
                object[] aParams = { e,
                                        this,
                                        IAExceptionCodes.IA_TXT_EX_RESA,
                                        "BaseCommand",
                                        "Getting result axis",
                                        true };
                IAReport.__e(aParams);
            }
        }

        /// <summary>
        /// Axis is of all dims - not only dims pertaining to the axis
        /// </summary>
        /// <param name="byMethod"></param>
        internal void GetResultDimensions(IABase.LoadDelegate byMethod, object aRef)
        {
            try
            {
                _theSession.checkActiveSession();
                // A null reference gives no delegate call at all, not even an empty one.
                if (aRef == null) return;
                ValmeVex.AdomdProxy.BIAxis anAxis = (ValmeVex.AdomdProxy.BIAxis)aRef;
                // Keys are collected in a Hashtable so that each one is reported once, however
                // many positions carry members of it. The Hashtable's key order is unspecified, so
                // the delivered order is too.
                System.Collections.Hashtable hash = new System.Collections.Hashtable();
                string aKey = "";
                if (anAxis == null) return;
                foreach (ValmeVex.AdomdProxy.BIPosition aPosition in anAxis.Positions)
                {
                    foreach (ValmeVex.AdomdProxy.BIMember aMember in aPosition.Members)
                    {
                        string dName = "", hName = "";
                        try
                        {
                            // If splitting the hierarchy unique name gives more than one piece,
                            // that name alone is the key; otherwise the key is the dimension
                            // unique name + "." + the hierarchy unique name.
                            String[] dimhier = _IABracketNameRx.Split(aMember.ParentLevel.ParentHierarchy.UniqueName);
                            if (dimhier.Length > 1) aKey = aMember.ParentLevel.ParentHierarchy.UniqueName;
                            else
                            {
                                hName = aMember.ParentLevel.ParentHierarchy.UniqueName;
                                dName = aMember.ParentLevel.ParentHierarchy.ParentDimension.UniqueName;
                                aKey = dName + "." + hName;
                            }
                        }
                        catch (System.ArgumentException e)
                        {
                            // Fallback when reading the member's level, hierarchy or dimension
                            // throws ArgumentException: the member's unique name is split, and its
                            // first piece and the member name are used to look the member up.
                            String[] dimhier = _IABracketNameRx.Split(aMember.UniqueName);
                            object[] memberClientParams = new Object[12];
                            global::IAEngine.IABaseMember.FindMemberByName(_theSession,
                                                                    dimhier[0],
                                                                    aMember.Name,
                                                                    out memberClientParams);
                            // If the lookup gives nothing, the key is built from the first two
                            // pieces of the member unique name, so that name must split into at
                            // least two pieces here.
                            if (memberClientParams == null)
                            {
                                aKey = dimhier[0] + "." + dimhier[1];
                            }
                            else
                            {
                                // Slot 9 and slot 10 of the lookup array are the positions this
                                // class fills with hierarchy and dimension names in its own member
                                // arrays. A single-piece slot 9 is prefixed with slot 10 and a
                                // dot; otherwise slot 9 is used alone.
                                if (_IABracketNameRx.Split((String)memberClientParams[9]).Length == 1)
                                    aKey = (String)memberClientParams[10]+"."+memberClientParams[9];
                                else aKey = (String)memberClientParams[9];
                            }
                        }
                        // Setting the value again for an existing key does not add a second entry.
                        hash[aKey] = 1;
                    }
                }
                object[] result;
                result = new object[hash.Count];
                // One delegate call with every distinct key in one array; an axis with no members
                // gives an empty array.
                hash.Keys.CopyTo(result, 0);
                byMethod(result);
            }
            catch (System.Exception e)
            {
                object[] aParams = { e,
                            this,
                            IAExceptionCodes.IA_TXT_EX_RESDIM,
                                        "BaseCommand",
                                        "Getting result dimensions",
                                        true };
                IAReport.__e(aParams);
            }
        }
        /// <summary>
        /// Axis is for dim and hier axis
        /// </summary>
        /// <param name="byMethod"></param>
        /// <param name="aRef"></param>
        internal void GetResultMemberSet(IABase.LoadDelegate byMethod,
                                         object aRef,
                                         string aDimName,
                                         string aHierName,
                                         bool firstOnly)
        {
            String thisMember = "";
            try
            {
                _theSession.checkActiveSession();
                if (aRef == null) return;
                ValmeVex.AdomdProxy.BIAxis anAxis = (ValmeVex.AdomdProxy.BIAxis)aRef;
                foreach (ValmeVex.AdomdProxy.BIPosition aPosition in anAxis.Positions)
                {
                    foreach (ValmeVex.AdomdProxy.BIMember aMember in aPosition.Members)
                    {
                        // Kept outside the loop so that the catch block can name the member being
                        // processed when a failure occurred.
                        thisMember = aMember.UniqueName;
                        String aDimension = aMember.ParentLevel.ParentHierarchy.ParentDimension.UniqueName;
                        String aHier;
                        // The hierarchy name used for comparison is the second piece of the split
                        // unique name when there are several pieces, otherwise the only piece.
                        String[] hierStr = _IABracketNameRx.Split(aMember.ParentLevel.ParentHierarchy.UniqueName);
                        if (hierStr.Length > 1) aHier = hierStr[1]; else aHier = hierStr[0];
                        // aHierName is split on every member even though it does not change inside
                        // the loops.
                        String[] sp_name = _IABracketNameRx.Split(aHierName);
                        // Dimension matching is an exact, case-sensitive comparison of the
                        // member's dimension unique name with aDimName.
                        if (aDimension == aDimName)
                        {
                            // A single-piece aHierName matches any hierarchy of the dimension.
                            // Otherwise its second piece must equal the member's hierarchy name as
                            // derived above.
                            if (sp_name.Length == 1 || sp_name[1] == aHier)
                            {
                                // Standard member array: name, caption, unique name, description,
                                // level depth as double, type -1, null, 0.0, level name, null
                                // hierarchy slot, the requested dimension name and child count.
                                object[] result =
                                        { aMember.Name,
                                        aMember.Caption,
                                        aMember.UniqueName,
                                        aMember.Description,
                                        (double)aMember.LevelDepth,
                                        -1,
                                        null,
                                        0.0,
                                        aMember.LevelName,
                                        null,
                                      aDimName,
                                      aMember.ChildCount,
                                        };
                                byMethod(result);
                            }
                        }
                    }
                }
            }
            catch (System.Exception e)
            {
                // The message names the requested dimension and hierarchy and, when known, the
                // member being processed when the failure occurred.
                StringBuilder msg = new StringBuilder("Getting result member set for Dimension:-");
                msg.Append(aDimName);
                msg.Append(" Hierarchy:-");
                msg.Append(aHierName);
                if (!String.IsNullOrEmpty(thisMember)) msg.Append(" Member:-"+thisMember);
                object[] aParams = { e,
                                        this,
                                        IAExceptionCodes.IA_TXT_EX_RESMEM,
                                        "BaseCommand",
                                        msg.ToString(),
                                        true };
                IAReport.__e(aParams);
            }
        }

        /// <summary>
        /// Axis Co-ordinate is a position in the axis. i.e. the 2nd (position) 
        /// column or third row
        /// </summary>
        /// <param name="byMethod"></param>
        /// <param name="aRef"></param>
        internal void GetResultCoordinates(IABase.LoadDelegate byMethod, object aRef)
        {
            try
            {
                _theSession.checkActiveSession();
                // One delegate call per position, each holding only that position's ordinal. A
                // null aRef fails inside the try and is reported rather than returned from
                // quietly.
                ValmeVex.AdomdProxy.BIAxis anAxis = (ValmeVex.AdomdProxy.BIAxis)aRef;
                foreach (ValmeVex.AdomdProxy.BIPosition aPosition in anAxis.Positions)
                {
                    object[] result = { aPosition.Ordinal };
                    byMethod(result);
                }
            }
            catch (System.Exception e)
            {
                object[] aParams = { e,
                            this,
                            IAExceptionCodes.IA_TXT_EX_RESCORD,
                                        "BaseCommand",
                                        "Getting result coordinates",
                                        true };
                IAReport.__e(aParams);
            }
        }
        /// <summary>
        /// Axis Co-ordinate comprises the Axis' positions which reference member sets
        /// </summary>
        /// <param name="byMethod"></param>
        /// <param name="aRef"></param>
        internal void GetResultCoordTuples(IABase.LoadDelegateArray byMethod, object aRef)
        {
            try
            {
                int i_1;
                ValmeVex.AdomdProxy.BIAxis anAxis;
                object[] result;
                string[] names;
                object[] theOldValues;
                _theSession.checkActiveSession();
                // Tuples are built one position at a time. Per member index, names and
                // theOldValues remember the last member seen and the array built for it, so
                // repeated members reuse their earlier array instead of rebuilding it.
                anAxis = (ValmeVex.AdomdProxy.BIAxis)aRef;
                result = new object[0];
                // Starts with room for 100 members per position and grows below when a position
                // has more, copying the old entries so that the cache survives.
                names = new string[100];
                theOldValues = new object[100];
                if (anAxis == null) return;
                foreach (ValmeVex.AdomdProxy.BIPosition aPosition in anAxis.Positions)
                {
                    BIMemberCollection members = aPosition.Members;
                    int aV = members.Count;
                    // The result array is rebuilt only when the member count changes. Otherwise
                    // the same instance is refilled and passed again, so a delegate that keeps it
                    // past its call will see it overwritten on the next position.
                    if (aV != result.Length)
                        result = new object[aV];
                    if (aV > names.Length)
                    {
                        string[] names_1 = new string[aV];
                        names.CopyTo(names_1, 0);
                        names = names_1;
                    }
                    if (aV > theOldValues.Length)
                    {
                        object[] theOldValues_1 = new object[aV];
                        theOldValues.CopyTo(theOldValues_1, 0);
                        theOldValues = theOldValues_1;
                    }
                    string hierName = "";
                    for (i_1 = 0; i_1 < aV; i_1++)
                    {
                        ValmeVex.AdomdProxy.BIMember aMember = members[i_1];
                        // Cache hit: the member at this index has the same unique name as at the
                        // same index in the last position that rebuilt it. For positions (A,X)
                        // then (A,Y), A reuses its array while Y gets a new one.
                        if (names[i_1] == aMember.UniqueName)
                            result[i_1] = theOldValues[i_1];
                        else
                        {
                            String hName;
                            try
                            {
                                // Reading the dimension and hierarchy can throw ArgumentException;
                                // in that case the dimension falls back to the first piece of the
                                // split member unique name and the hierarchy slot is null.
                                hierName = aMember.ParentLevel.ParentHierarchy.ParentDimension.UniqueName;
                                hName = aMember.ParentLevel.ParentHierarchy.UniqueName;
                            }
                            catch (System.ArgumentException e)
                            {
                                String[] dimhier = _IABracketNameRx.Split(aMember.UniqueName);
                                hierName = dimhier[0];
                                hName = null;
                            }
                            // Slot 9 carries the hierarchy unique name and slot 10 the dimension
                            // name, unlike the arrays built for member sets.
                            object[] result_1 =
                                                                { aMember.Name,
                                                                  aMember.Caption,
                                                                  aMember.UniqueName,
                                                                  aMember.Description,
                                                                  (double)aMember.LevelDepth,
                                                                  -1,
                                                                  null,
                                                                  0.0,
                                                                  aMember.LevelName,
                                                                  hName,
                                                                  hierName,
                                                                  aMember.ChildCount};
                            names[i_1] = aMember.UniqueName;
                            theOldValues[i_1] = result_1;
                            result[i_1] = result_1;
                        }
                    }
                    // The delegate receives the position ordinal together with one member array
                    // per member of that position.
                    byMethod(aPosition.Ordinal, result);
                }
            }
            catch (System.Exception e)
            {
                object[] aParams = { e,
                                        this,
                                        IAExceptionCodes.IA_TXT_EX_RESCORD,
                                        "BaseCommand",
                                        "Getting result coordinates",
                                        true };
                IAReport.__e(aParams);
            }
        }
        /// <summary>
        /// Axis Co-ordinate comprises the Axis' position which a member set
        /// </summary>
        /// <param name="byMethod"></param>
        /// <param name="aRef"></param>
        internal void GetResultCoordTuple(int onPosition, IABase.LoadDelegate byMethod, object aRef)
        {
            try
            {
                ValmeVex.AdomdProxy.BIAxis anAxis;
                ValmeVex.AdomdProxy.BIPosition aPosition;
                object[] result_1;
                _theSession.checkActiveSession();
                anAxis = (ValmeVex.AdomdProxy.BIAxis)aRef;
                // Positions are indexed directly by onPosition; an index outside the range fails
                // inside the try and is reported.
                aPosition = anAxis.Positions[onPosition];
                foreach (ValmeVex.AdomdProxy.BIMember aMember in aPosition.Members)
                {
                    // One delegate call per member, with both the hierarchy and dimension slots
                    // left null.
                    result_1 =
                        new object[]
                                            {aMember.Name,
                                            aMember.Caption,
                                            aMember.UniqueName,
                                            aMember.Description,
                                            (double)aMember.LevelDepth,
                                            -1,
                                            null,
                                            0.0,
                                            aMember.LevelName,
                                              null,
                                              null,
                                          aMember.ChildCount
                                            };
                    byMethod(result_1);
                }
            }
            catch (System.Exception e)
            {
                object[] aParams = { e,
                            this,
                            IAExceptionCodes.IA_TXT_EX_RESCORD,
                                        "BaseCommand",
                                        "Getting result coordinates",
                                        true };
                IAReport.__e(aParams);
            }
        }
        void GetNames(ValmeVex.AdomdProxy.BIMember member,
                      out string dimensionName,
                      out string hierarchyName)
        {
            hierarchyName = "";
            dimensionName = "";
        }
        /// <summary>
        /// Run through the axis and construct both the dimensions and the tuples as a one pass
        /// proposition
        /// </summary>
        /// <param name="byMethod"></param>
        /// <param name="aRef"></param>
        internal void GetResultDimensionsAndCoordTuples(IABase.LoadDelegateArray TuplesLoadMethod,
                                                        IABase.LoadDelegate DimLoadMethod,
            object aRef)
        {
            try
            {
                // Combines GetResultCoordTuples and GetResultDimensions in one pass over the axis.
                // Tuples go out per position, and the distinct dimension keys go out once, after
                // the last position.
                object[] result = new object[0];
                string[] names = new string[100];
                object[] theOldValues = new object[100];
                // Keys are added only when a member array is built. A cached member has already
                // added its key on the pass that built it, so the key set still covers every
                // member.
                Hashtable hash = new Hashtable();
                _theSession.checkActiveSession();
                if (aRef == null) return;
                int i_1;
                ValmeVex.AdomdProxy.BIAxis anAxis = (ValmeVex.AdomdProxy.BIAxis)aRef;
                if (anAxis == null) return;
                foreach (ValmeVex.AdomdProxy.BIPosition aPosition in anAxis.Positions)
                {
                    BIMemberCollection members = aPosition.Members;
                    int aV = members.Count;
                    if (aV != result.Length)
                        result = new object[aV];
                    if (aV > names.Length)
                    {
                        string[] names_1 = new string[aV];
                        names.CopyTo(names_1, 0);
                        names = names_1;
                    }
                    if (aV > theOldValues.Length)
                    {
                        object[] theOldValues_1 = new object[aV];
                        theOldValues.CopyTo(theOldValues_1, 0);
                        theOldValues = theOldValues_1;
                    }
                    string aKey = "";
                    string hName = "";
                    string hierName = "";
                    for (i_1 = 0; i_1 < aV; i_1++)
                    {
                        // hName and hierName are reset for each member so that a cache hit cannot
                        // leak the values of the previous member.
                        ValmeVex.AdomdProxy.BIMember aMember = aPosition.Members[i_1];
                        hName = "";
                        hierName = "";
                        // Same cache rule as GetResultCoordTuples: a match on unique name at the
                        // same member index reuses the stored array.
                        if (names[i_1] == aMember.UniqueName)
                            result[i_1] = theOldValues[i_1];
                        else
                        {
                            try
                            {
                                // The key follows GetResultDimensions: the hierarchy unique name
                                // alone when it splits into several pieces, otherwise the
                                // dimension name + "." + the hierarchy name.
                                hName = aMember.ParentLevel.ParentHierarchy.UniqueName;
                                hierName = aMember.ParentLevel.ParentHierarchy.ParentDimension.UniqueName;
                                String[] dimhier = _IABracketNameRx.Split(hName);
                                if (dimhier.Length > 1) aKey = hName;
                                else aKey = hierName + "." + hName;
                            }
                            catch (System.ArgumentException e)
                            {
                                // The ArgumentException fallback matches GetResultDimensions,
                                // which also needs the member unique name to split into at least
                                // two pieces when the lookup finds nothing.
                                String[] dimhier = _IABracketNameRx.Split(aMember.UniqueName);
                                object[] memberClientParams = new Object[12];
                                global::IAEngine.IABaseMember.FindMemberByName(_theSession,
                                                                        dimhier[0],
                                                                        aMember.Name,
                                                                        out memberClientParams);
                                if (memberClientParams == null)
                                {
                                    aKey = dimhier[0] + "." + dimhier[1];
                                }
                                else
                                {
                                    if (_IABracketNameRx.Split((String)memberClientParams[9]).Length == 1)
                                        aKey = (String)memberClientParams[10] + "." + memberClientParams[9];
                                    else aKey = (String)memberClientParams[9];
                                }
                                // In the fallback, the hierarchy slot gets the computed key and
                                // the dimension slot gets the first piece of the member unique
                                // name.
                                hName = aKey;
                                hierName = dimhier[0];
                            }
                            object[] result_1 =
                                                                new object[]
                                                                { aMember.Name,
                                  aMember.Caption,
                                  aMember.UniqueName,
                                  aMember.Description,
                                  (double)aMember.LevelDepth,
                                  -1,
                                  null,
                                  0.0,
                                  aMember.LevelName,
                                  hName,
                                  hierName,
                                  aMember.ChildCount
                                                                };
                            names[i_1] = aMember.UniqueName;
                            theOldValues[i_1] = result_1;
                            result[i_1] = result_1;
                            // Recorded only on the rebuild path; see the note on the cache rule
                            // above.
                            hash[aKey] = 1;
                        }
                    }
                    // As in GetResultCoordTuples, the result array instance may be reused across
                    // calls while the member count is unchanged.
                    TuplesLoadMethod(aPosition.Ordinal, result);
                }
                // Dimension keys go out in a single call after all tuples, in unspecified
                // Hashtable order.
                object[] result2 = new object[hash.Count];
                hash.Keys.CopyTo(result2, 0);
                DimLoadMethod(result2);
            }
            catch (System.Exception e)
            {
                object[] aParams = { e,
                            this,
                            IAExceptionCodes.IA_TXT_EX_RESDIM,
                                        "BaseCommand",
                                        "Getting result dimensions",
                                        true };
                IAReport.__e(aParams);
            }
        }

        /// <summary>
        /// Return the first column of the first axis
        /// </summary>
        /// <returns></returns>
        internal bool _getMembersOnColumn(out string[] names,
             out string[] captions)
        {
            try
            {
                _theSession.checkActiveSession();
                // Reads axis 0 and takes only the first member of each position. Names and
                // captions are parallel arrays, one entry per position.
                ValmeVex.AdomdProxy.BIPositionCollection positions = _theCellset.Axes[0].Positions;
                names = new string[positions.Count];
                captions = new string[positions.Count];
                for (int i_1 = 0; i_1 < positions.Count; i_1++)
                {
                    // A position with no members throws here, and the whole call then falls to the
                    // catch.
                    ValmeVex.AdomdProxy.BIMember aMember = positions[i_1].Members[0];
                    names[i_1] = aMember.UniqueName;
                    captions[i_1] = aMember.Caption;
                }
                return true;
            }
            catch
            {
                // Any failure, including a missing cell set, gives false with both out arrays null
                // and no partial data.
                names = captions = null;
                return false;
            }
        }

        internal object[] _getMemberOnColumn(string aDimName)
        {
            try
            {
                _theSession.checkActiveSession();
                ValmeVex.AdomdProxy.BIPositionCollection positions = _theCellset.Axes[0].Positions;
                // Only the first member of the first position on axis 0 is used; the dimension
                // slot is filled from aDimName. Any failure returns null.
                ValmeVex.AdomdProxy.BIMember aMember = positions[0].Members[0];
                object[] result =
                        { aMember.Name,
                          aMember.Caption,
                          aMember.UniqueName,
                          aMember.Description,
                          (double)aMember.LevelDepth,
                          -1,
                          null,
                          0.0,
                          aMember.LevelName,
                          null,
                          aDimName,
                          aMember.ChildCount
                        };
                return result;
            }
            catch
            { return null; }
        }

        internal int _loadMembersOnColumn(int limit,
               string aDimName,
            IAEngineEnum.IAMemberTypes aType,
            IABase.LoadDelegate byMethod)
        {
            int retval = 0;
            try
            {
                _theSession.checkActiveSession();
                ValmeVex.AdomdProxy.BIPositionCollection positions = _theCellset.Axes[0].Positions;
                // Unlike the other column loaders, this one delivers every member of each
                // position. A positive limit caps the total across all positions, and zero or a
                // negative limit means no cap.
                for (int i_1 = 0; i_1 < positions.Count && !(limit > 0 && retval >= limit); i_1++)
                {
                    ValmeVex.AdomdProxy.BIMemberCollection members = positions[i_1].Members;
                    // Example with limit 3 and two members per position: position 0 delivers 2,
                    // position 1 delivers 1 and breaks at 3, and the outer condition then stops.
                    for (int j = 0; j < members.Count; j++)
                    {
                        ValmeVex.AdomdProxy.BIMember aMember = positions[i_1].Members[j];
                        object[] result =
                        { aMember.Name,
                          aMember.Caption,
                          aMember.UniqueName,
                          aMember.Description,
                          (double)aMember.LevelDepth,
                          aType,
                          null,
                          0.0,
                          aMember.LevelName,
                          null,
                          aDimName,
                          aMember.ChildCount
                        };
                        byMethod(result);
                        retval++;
                        // The inner break ends only the member loop; the outer loop's test on
                        // retval is what stops the remaining positions.
                        if (limit > 0 && retval == limit) break;
                    }
                }
            }
            catch
            {/* eat this */}
            return retval;
        }

        internal System.Collections.ArrayList _loadSetOnColumn(int limit,
               string aDimName,
            IAEngineEnum.IAMemberTypes aType)
        {
            int retval = 0;
            System.Collections.ArrayList aResult = new System.Collections.ArrayList();
            try
            {
                _theSession.checkActiveSession();
                BIPositionCollection positions = _theCellset.Axes[0].Positions;
                for (int i_1 = 0; i_1 < positions.Count; i_1++)
                {
                    // First member of each position only, collected into an ArrayList instead of
                    // being delivered through a delegate.
                    ValmeVex.AdomdProxy.BIMember aMember = positions[i_1].Members[0];
                    object[] result =
                    { aMember.Name,
                          aMember.Caption,
                          aMember.UniqueName,
                          aMember.Description,
                          (double)aMember.LevelDepth,
                          aType,
                          null,
                          0.0,
                          aMember.LevelName,
                          null,
                          aDimName,
                          aMember.ChildCount
                    };
                    aResult.Add(result);
                    retval++;
                    // A positive limit caps the number of arrays, and zero or a negative value
                    // means all positions.
                    if (limit > 0 && retval == limit) break;
                }
            }
            catch
            {/* eat this */}
            // Failures are swallowed, so the list can be partial or empty, but it is never null.
            return aResult;
        }
        internal int _loadMembersOnRow(int limit,
               string aDimName,
            IAEngineEnum.IAMemberTypes aType,
            IABase.LoadDelegate byMethod)
        {
            int retval = 0;
            try
            {
                _theSession.checkActiveSession();
                // Row counterpart of the column loader: axis 1, first member of each position,
                // with the same positive-limit rule.
                ValmeVex.AdomdProxy.BIPositionCollection positions = _theCellset.Axes[1].Positions;
                for (int i_1 = 0; i_1 < positions.Count; i_1++)
                {
                    ValmeVex.AdomdProxy.BIMember aMember = positions[i_1].Members[0];
                    object[] result =
                    { aMember.Name,
                      aMember.Caption,
                      aMember.UniqueName,
                      aMember.Description,
                      (double)aMember.LevelDepth,
                      aType,
                      null,
                      0.0,
                      aMember.LevelName,
                      null,
                      aDimName,
                      aMember.ChildCount
                    };
                    byMethod(result);
                    retval++;
                    if (limit > 0 && retval == limit) break;
                }
            }
            catch
            {/* eat this */}
            return retval;
        }
        /// <summary>
        /// Return the distinct set of strings on the first column and first axis
        /// </summary>
        /// <returns></returns>
        internal string[] _getDistinctStringsOnColumn()
        {
            Hashtable aHash = new Hashtable();
            try
            {
                _theSession.checkActiveSession();
                ValmeVex.AdomdProxy.BIPositionCollection positions0 = _theCellset.Axes[0].Positions;
                // Requires exactly one column; any other column count returns null without reading
                // cells.
                if (positions0.Count != 1) return null;
                ValmeVex.AdomdProxy.BIPositionCollection positions =
                    _theCellset.Axes[1].Positions;
                int aV = positions.Count;
                // An empty row axis returns null, the same as finding no non-empty values.
                if (aV == 0) return null;
                for (int i_1 = 0; i_1 < aV; i_1++)
                {
                    // Cells are addressed as [column, row], so this walks down the single column
                    // row by row.
                    ValmeVex.AdomdProxy.BICell aCell = _theCellset.Cells[0, i_1];
                    if (aCell != null && aCell.Value != null &&
                            aCell.GetType() != typeof(System.DBNull)
                            && aCell.Value.GetType() != typeof(System.DBNull))
                    {
                        String s = aCell.FormattedValue;
                        if (s != null && s.Length > 0)
                            aHash[s] = 1;
                    }
                }
            }
            catch
            {/* eat this */}
            // Distinct non-empty formatted values in unspecified Hashtable order, or null when
            // none were found. Blank and DBNull cells never contribute.
            if (aHash.Count > 0)
            {
                ICollection aKeys = aHash.Keys;
                String[] theResult = new String[aKeys.Count];
                aKeys.CopyTo(theResult, 0);
                return theResult;
            }
            return null;
        }

        internal object _getPropertyOnColumn()
        {
            object objResult = null; // default
            try
            {
                _theSession.checkActiveSession();
                ValmeVex.AdomdProxy.BIPositionCollection positions = _theCellset.Axes[0].Positions;
                // First member of the first position on axis 0; its first member property is
                // returned.
                ValmeVex.AdomdProxy.BIMember aMember = positions[0].Members[0];
                ValmeVex.AdomdProxy.BIMemberPropertyCollection memProps = aMember.MemberProperties;
                // ensure the is the member key property is the only one
                ValmeVex.AdomdProxy.BIMemberProperty memProp = memProps[0];
                // Any failure, including an empty property collection, returns null, the same as a
                // property whose value is null.
                objResult = memProp.Value;
            }
            catch
            {/* eat this */}
            return objResult;
        }

        private bool _willMatch(string s, string[] ss, bool IgnoreCase)
        {
            // False for an empty pattern array or an empty or null candidate.
            if (ss.Length < 1 || String.IsNullOrEmpty(s)) return false;
            // Reduce the IgnoreCase to a string comparison problem
            if (IgnoreCase)
            {
                // When IgnoreCase is set, both sides are lowercased and trimmed. The entries of
                // the caller's ss array are rewritten in place, which is harmless when the same
                // array is matched repeatedly because a second lowercase and trim changes nothing.
                s = s.ToLower().Trim();
                for (int i_1 = 0; i_1 < ss.Length; i_1++)
                {
                    ss[i_1] = ss[i_1].ToLower().Trim();
                }
            }
            // If we get too complicated then try to run a doesMatch
            if (ss.Length == 1 && s != ss[0]) return false;
            // Construct a matching regular expression
            StringBuilder aRx = new StringBuilder();
            // The pieces are joined with ".*", so each gap matches any run of characters. The
            // pieces are inserted as regular-expression text, not escaped.
            string anyVal = ".*"; // any chars or none
            for (int i_1 = 0; i_1 < ss.Length; i_1++)
            {
                // A single piece is decided by the equality test above. With several pieces: a
                // non-empty first piece anchors the start, a non-empty last piece anchors the end,
                // and empty ends leave that side open.
                if (i_1 == 0)
                {
                    // Match from start - use first substring
                    if (!String.IsNullOrEmpty(ss[i_1].Trim()))
                    {
                        aRx.Append("^" + ss[i_1]);
                    }
                }
                else if (i_1 == ss.Length - 1)
                {
                    // Match to end - use last substring
                    if (String.IsNullOrEmpty(ss[i_1].Trim()))
                    {
                        // Worked example: {"ab",""} gives "^ab.*", a prefix match, while {"","cd"}
                        // gives ".*cd$", a suffix match.
                        aRx.Append(anyVal);
                    }
                    else
                    {
                        aRx.Append(anyVal + ss[i_1] + "$");
                    }
                }
                else
                {
                    // Middle pieces must appear in order. {"ab","x","cd"} gives "^ab.*x.*cd$",
                    // which matches "ab-x-cd" and rejects "abcd".
                    aRx.Append(anyVal + ss[i_1]);
                }
            }
            // A new Regex is built on every call; nothing is cached between calls.
            Regex aMatchRx = new Regex(aRx.ToString());
            return aMatchRx.IsMatch(s);
        }
        internal int _loadMatchingMembersOnColumn(int limit,
                                string[] ss,
            bool IgnoreCase,
               string aDimName,
            IABase.LoadDelegate byMethod)
        {
            int retval = 0;
            try
            {
                _theSession.checkActiveSession();
                ValmeVex.AdomdProxy.BIPositionCollection positions = _theCellset.Axes[0].Positions;
                for (int i_1 = 0; i_1 < positions.Count; i_1++)
                {
                    ValmeVex.AdomdProxy.BIMember aMember = positions[i_1].Members[0];
                    // Only the caption of the first member of each position on axis 0 is tested.
                    if (_willMatch(aMember.Caption, ss, IgnoreCase))
                    {
                        object[] result =
                        { aMember.Name,
                          aMember.Caption,
                          aMember.UniqueName,
                          aMember.Description,
                          (double)aMember.LevelDepth,
                          -1,
                          null,
                          0.0,
                          aMember.LevelName,
                          null,
                          aDimName,
                          aMember.ChildCount
                        };
                        byMethod(result);
                        retval++;
                        // The limit test here is limit > -1. Because retval is at least 1 when
                        // compared, a limit of 0 behaves like no limit, the same as -1.
                        if (limit > -1 && retval == limit) break;
                    }
                }
            }
            catch
            {/* eat this */}
            return retval;
        }
        internal int _countMatchingMembersOnColumn(
                                string[] ss,
            bool IgnoreCase)
        {
            int retval = 0;
            try
            {
                _theSession.checkActiveSession();
                ValmeVex.AdomdProxy.BIPositionCollection positions = _theCellset.Axes[0].Positions;
                for (int i_1 = 0; i_1 < positions.Count; i_1++)
                {
                    ValmeVex.AdomdProxy.BIMember aMember = positions[i_1].Members[0];
                    // Same matching and axis rules as the loader above, but it only counts. An
                    // exception returns the count reached so far.
                    if (_willMatch(aMember.Caption, ss, IgnoreCase))
                    {
                        retval++;
                    }
                }
            }
            catch
            {/* eat this */}
            return retval;
        }
        internal int _getIntValueOnColumn()
        {
            try
            {
                _theSession.checkActiveSession();
                // Cells[0] addresses the first cell by ordinal.
                ValmeVex.AdomdProxy.BICell aCell = _theCellset.Cells[0];
                int retVal = 0;
                object aValue = aCell.Value;
                if (aCell == null || aCell.Value == null) aValue = null;
                else if (aCell.GetType() == typeof(System.DBNull)
                        || aCell.Value.GetType() == typeof(System.DBNull))
                {
                    aValue = null;
                }
                // Convert.ToInt32(null) gives 0, so an empty cell and a failure both return 0. A
                // double is rounded to even, so 2.5 gives 2, and a numeric string is parsed.
                retVal = Convert.ToInt32(aValue);
                return retVal;
            }
            catch { return 0; }
        }

        internal String _getStringValueOnColumn()
        {
            try
            {
                _theSession.checkActiveSession();
                // Returns the formatted text of the first cell by ordinal.
                ValmeVex.AdomdProxy.BICell aCell = _theCellset.Cells[0];
                String retVal = "";
                object aValue = aCell.Value;
                if (aCell == null || aCell.Value == null) aValue = null;
                else if (aCell.GetType() == typeof(System.DBNull)
                        || aCell.Value.GetType() == typeof(System.DBNull))
                {
                    aValue = null;
                }
                else
                {
                    // The formatted value is used rather than the raw value, so the result follows
                    // the server's formatting.
                    aValue = aCell.FormattedValue;
                }
                // Convert.ToString turns the null of an empty or DBNull cell into an empty string,
                // while any exception returns null, so a caller can tell the two apart.
                retVal = Convert.ToString(aValue);
                return retVal;
            }
            catch { return null; }
        }

        /// <summary>
        /// Cell properties is a set of name value parameters describing a cell
        /// </summary>
        /// <param name="byMethod"></param>
        internal void GetGridProperties(IABase.LoadDelegate byMethod)
        {
            try
            {
                _theSession.checkActiveSession();
                // Visits every cell in the set and each of its properties, so property names
                // repeat once per cell.
                ValmeVex.AdomdProxy.BICellCollection aSet = _theCellset.Cells;
                foreach (ValmeVex.AdomdProxy.BICell aCell in aSet)
                {
                    ValmeVex.AdomdProxy.BICellPropertyCollection aCellP = aCell.CellProperties;
                    foreach (ValmeVex.AdomdProxy.BICellProperty aP in aCellP)
                    {
                        // The delegate gets {name, type, value}, with typeof(object) standing in
                        // as the type when the value is null.
                        object[] result =
                        { aP.Name,
                          (aP.Value != null) ? aP.Value.GetType() : typeof(object),
                          aP.Value
                        };
                        byMethod(result);
                    }
                }
            }
            catch (System.Exception e)
            {
                object[] aParams = { e,
                            this,
                            IAExceptionCodes.IA_TXT_EX_GRIDPROP,
                                        "BaseCommand",
                                        "Getting properties available for cells in the grid",
                                        true };
                IAReport.__e(aParams);
            }
        }
        /// <summary>
        /// GridView is essentially a 2D array comprising cells returned by the MDX Query
        /// </summary>
        /// <param name="byMethod"></param>
        internal void GetResultGrid(IABase.LoadDelegate byMethod)
        {
            try
            {
                _theSession.checkActiveSession();
                ValmeVex.AdomdProxy.BIAxisCollection anAxisSet = _theCellset.Axes;
                // Slot 0 holds the filter axis size and slots 1..n hold each axis size in axis
                // order.
                int[] sizes = new int[anAxisSet.Count + 1];
                int ia = 0;
                foreach (ValmeVex.AdomdProxy.BIAxis anAxis in anAxisSet)
                {
                    // Pre-increment makes the first axis land in slot 1. With 5 columns, 3 rows
                    // and a one-position filter axis, sizes is {1, 5, 3}.
                    sizes[++ia] = anAxis.Positions.Count;
                }
                if (_theCellset.FilterAxis == null)
                {
                    sizes[0] = 0;
                }
                else
                {
                    sizes[0] = _theCellset.FilterAxis.Positions.Count;
                }
                // The array is wrapped so that the delegate receives it as the single element of
                // its argument.
                byMethod(new object[] { sizes });
            }
            catch (System.Exception e)
            {
                object[] aParams = { e,
                            this,
                            IAExceptionCodes.IA_TXT_EX_RESGRID,
                            "BaseCommand",
                            "Getting result grid",
                            true };
                IAReport.__e(aParams);
            }
        }
        /// <summary>
        /// Obtains the  GridView from the Data Server (OLAP cube)
        /// </summary>
        /// <returns></returns>
        internal object[,] GetGrid(string s_for_null)
        {
            _theSession.checkActiveSession();
            // X axis
            int axisCount = _theCellset.Axes[0].Positions.Count;
            // Needs both axis 0 and axis 1; a result with a single axis fails here rather than
            // producing one row.
            int axis_1Count = _theCellset.Axes[1].Positions.Count;
            // The result is laid out [row, column], while cell lookups below take [column, row].
            object[,] result = new object[axis_1Count, axisCount];
            // pos[0] tracks the column and pos[1] the row; both are kept equal to j and i, so a
            // cell lookup never runs ahead of the loops.
            int[] pos = new int[2];
            pos[0] = pos[1] = 0;
            int i,j;
            for (i = 0; i < axis_1Count; i++)
            {
                for (j = 0, pos[0] = 0; j < axisCount; j++, pos[0] = j)
                {
                    // A null cell or null value yields s_for_null.
                    ValmeVex.AdomdProxy.BICell aCell = _theCellset.Cells[pos[0],pos[1]];
                    if(aCell == null || aCell.Value == null)
                    {
                        result[i,j] = s_for_null;
                    }
                    else
                    {
                        result[i, j] = aCell.Value;
                        // "#N/A" formatted cells and DBNull values are also replaced by
                        // s_for_null, so every empty-looking cell shares the one marker chosen by
                        // the caller.
                        if (aCell.FormattedValue == "#N/A")
                        {
                            result[i, j] = s_for_null;
                        }
                        else if (aCell.Value != null)
                            if (aCell.GetType() == typeof(System.DBNull)
                                    || aCell.Value.GetType() == typeof(System.DBNull))
                            {
                                result[i, j] = s_for_null;
                            }
                    }
                }
                // Moves to the next row for the next pass of the outer loop.
                pos[1] = i + 1;
            }
            return result;
        }
        internal object[,] GetRowHeaderDetails(bool willEliminateDups)
        {
            // Details form: each entry is a two-element {caption, member array}.
            return GetRowHeaders(willEliminateDups, false);
        }
        internal string[,] GetRowHeaders(bool willEliminateDups)
        {
            // Every entry is a caption when caption_only is true, so the conversion just retypes
            // the values to string.
            object[,] retVal = GetRowHeaders(willEliminateDups, true);
            string[,] retValS = new string[retVal.GetLength(0), retVal.GetLength(1)];
            for (int i = 0; i < retVal.GetLength(0); i++)
            {
                for (int j = 0; j < retVal.GetLength(1); j++)
                {
                    retValS[i, j] = Convert.ToString(retVal[i, j]);
                }
            }
            return retValS;
        }
        internal object[,] GetRowHeaders(bool willEliminateDups, bool caption_only)
        {
            _theSession.checkActiveSession();
            int axisCount = _theCellset.Axes[1].Positions.Count;
            // Row headers come from axis 1. An empty axis or a first position with no members
            // returns an empty array; the member count of the first position sets the width.
            if (axisCount == 0) return new string[0, 0];
            int axis_1Count = _theCellset.Axes[1].Positions[0].Members.Count;
            if (axis_1Count == 0) return new string[0, 0];

            // Laid out [position, member index]: one row per row position, one column per member
            // in that position's tuple.
            object[,] result = new object[axisCount, axis_1Count];
            // Holds, per member index, the caption seen in the previous position; dedup compares
            // within the same column only.
            String[] lastMembers = new string[axis_1Count];

            int i = 0;
            foreach (ValmeVex.AdomdProxy.BIPosition position in _theCellset.Axes[1].Positions)
            {
                int j = 0;
                foreach (ValmeVex.AdomdProxy.BIMember aMember in position.Members)
                {
                    String cap = aMember.Caption;
                    // With willEliminateDups, rows (2020,Q1), (2020,Q2), (2021,Q1) give
                    // ("2020","Q1"), ("","Q2"), ("2021","Q1"). The stored caption updates even
                    // when blanked, so runs of three or more blank out fully.
                    String memberCaption = cap == lastMembers[j] && willEliminateDups == true ? "" : cap;
                    lastMembers[j] = cap;
                    if (caption_only == true)
                    {
                        result[i, j] = memberCaption;
                    }
                    else
                    {
                        object[] lastParams = null;
                        // The member array comes from a lookup by unique name. When that gives
                        // null, a standard array is built from the member itself with both name
                        // slots null.
                        global::IAEngine.IABaseMember.FindMemberByName(_theSession,
                                aMember.UniqueName,
                                out lastParams);
                        if (lastParams == null) lastParams = new object[]
                                {aMember.Name,
                                aMember.Caption,
                                aMember.UniqueName,
                                aMember.Description,
                                (double)aMember.LevelDepth,
                                -1,
                                null,
                                0.0,
                                aMember.LevelName,
                              null,
                              null,
                          aMember.ChildCount};

                        // The caption here is the deduplicated one, possibly an empty string,
                        // while the member array always describes the actual member.
                        result[i, j] = new object[2]{ memberCaption, lastParams };
                    }
                    j++;
                }
                i++;
            }
            return result;
        }

        
        /// <summary>
        /// Column counterpart of GetRowHeaderDetails, reading axis 0.
        /// </summary>
        internal object[,] GetColumnHeaderDetails(bool willEliminateDups)
        {
            return GetColumnHeaders(willEliminateDups, false);
        }
        internal string[,] GetColumnHeaders(bool willEliminateDups)
        {
            object[,] retVal = GetColumnHeaders(willEliminateDups, true);
            string[,] retValS = new string[retVal.GetLength(0), retVal.GetLength(1)];
            for (int i = 0; i < retVal.GetLength(0); i++)
            {
                for (int j = 0; j < retVal.GetLength(1); j++)
                {
                    retValS[i, j] = Convert.ToString(retVal[i, j]);
                }
            }
            return retValS;
        }

        internal object[,] GetColumnHeaders(bool willEliminateDups, bool caption_only)
        {
            _theSession.checkActiveSession();
            int axisCount = _theCellset.Axes[0].Positions.Count;
            if (axisCount == 0) return new string[0, 0]; 
            int axis_1Count = _theCellset.Axes[0].Positions[0].Members.Count;
            if (axis_1Count == 0) return new string[0, 0]; 

            // Transposed against row headers: [member index, position], so each tuple level
            // becomes one header row across the columns.
            object[,] result = new object[axis_1Count, axisCount];
            String[] lastMembers = new string[axis_1Count];

            int i = 0;
            foreach (ValmeVex.AdomdProxy.BIPosition position in _theCellset.Axes[0].Positions)
            {
                int j = 0;
                foreach (ValmeVex.AdomdProxy.BIMember aMember in position.Members)
                {
                    String cap = aMember.Caption;
                    String memberCaption = cap == lastMembers[j] && willEliminateDups == true ? "" : cap;
                    lastMembers[j] = cap;
                    if (caption_only == true)
                    {
                        // j indexes the tuple level and i the column position; dedup runs left to
                        // right along each header row.
                        result[j, i] = memberCaption;
                    }
                    else
                    {
                        object[] lastParams = null;
                        global::IAEngine.IABaseMember.FindMemberByName(_theSession,
                                aMember.UniqueName,
                                out lastParams);
                        if (lastParams == null) lastParams = new object[]
                                {aMember.Name,
                                aMember.Caption,
                                aMember.UniqueName,
                                aMember.Description,
                                (double)aMember.LevelDepth,
                                -1,
                                null,
                                0.0,
                                aMember.LevelName,
                              null,
                              null,
                          aMember.ChildCount};

                        result[j, i] = new object[2] { memberCaption, lastParams };
                    }
                    j++;
                }
                i++;
            }
            return result;
        }
        /// <summary>
        /// Valid Grid Test - has a querry been run that result in a gridview
        /// </summary>
        /// <returns></returns>
        internal bool IsValidGrid()
        {
            // True once any cell-set execute has succeeded and until Close, InvalidateGrid or a
            // failed executeSchemaMDX clears the field.
            return _theCellset != null;
        }
        /// <summary>
        /// Invalidates GridView (removes it from the command and release of resources
        /// </summary>
        internal void InvalidateGrid()
        {
            try
            {
                // Only drops the reference; unlike Close it neither calls Close on the cell set
                // nor touches the command.
                _theCellset = null;
            }
            catch
            {/* eat this */
            }
            finally
            {
                _theCellset = null;
            }
        }
        /// <summary>
        /// Provides grid value at [col,row] - given parameters are zero base
        /// </summary>
        /// <returns></returns>
        internal object GetObject(int onRow, int onCol, out IADataStatusConstants aStatus)
        {
            object aValue = null;
            // Starts at IADataIsNull, so each path that does not reach a real value leaves that
            // status.
            aStatus = IADataStatusConstants.IADataIsNull;
            _theSession.checkActiveSession();
            if (onCol >= _theCellset.Axes[0].Positions.Count
                || onRow >= _theCellset.Axes[1].Positions.Count)
            {
                object[] aParams = { null,
                           this,
                           IAExceptionCodes.IA_TXT_ERR_BOUNDS,
                          "BaseCommand - getValue",
                          "Getting Grid Values"};
                throw new IAException(aParams, "Row,Column outside Grid Bounds");
            }
            try
            {
                // Public arguments run (row, column); the cell collection takes [column, row].
                ValmeVex.AdomdProxy.BICell aCell = _theCellset.Cells[onCol, onRow];
                if (aCell == null || aCell.Value == null)
                {
                    aValue = null;
                    aStatus = IADataStatusConstants.IADataIsNull;
                }
                // A "#N/A" formatted value counts as null.
                if (aCell.FormattedValue == "#N/A")
                {
                    aValue = null;
                    aStatus = IADataStatusConstants.IADataIsNull;
                }
                else
                {
                    // Only a non-null, non-DBNull value gets IADataStatusOK; any exception leaves
                    // null with IADataIsNull.
                    aValue = aCell.Value;
                if (aValue == null) aStatus = IADataStatusConstants.IADataIsNull;
                else
                    if (aCell.GetType() == typeof(System.DBNull)
                            || aCell.Value.GetType() == typeof(System.DBNull))
                    {
                        aValue = null;
                        aStatus = IADataStatusConstants.IADataIsNull;
                    }
                    else
                    {
                        aStatus = IADataStatusConstants.IADataStatusOK;
                    }
                }
            }
            catch
            {
                aValue = null;
                aStatus = IADataStatusConstants.IADataIsNull;
            }
            return aValue;
        }

        internal double GetValue(int onRow, int onCol, out IADataStatusConstants aStatus)
        {
            double result = 0.0;
            // Starts at OK, and every null path below changes it, so OK comes back only with a
            // converted value.
            aStatus = IADataStatusConstants.IADataStatusOK;
            _theSession.checkActiveSession();
            if (onCol >= _theCellset.Axes[0].Positions.Count
                || onRow >= _theCellset.Axes[1].Positions.Count)
            {
                object[] aParams = { null,
                          this,
                          IAExceptionCodes.IA_TXT_ERR_BOUNDS,
                          "BaseCommand - getValue",
                          "Getting Grid Values"};
                throw new IAException(aParams, "Row,Column outside Grid Bounds");
            }
            try
            {
                ValmeVex.AdomdProxy.BICell aCell = _theCellset.Cells[onCol, onRow];
                // Null cells, null values and DBNull all give 0.0 with IADataIsNull.
                if (aCell == null || aCell.Value == null)
                {
                    aStatus = IADataStatusConstants.IADataIsNull;
                }
                else if (aCell.GetType() == typeof(System.DBNull))
                {
                    aStatus = IADataStatusConstants.IADataIsNull;
                }
                else if (aCell.Value.GetType() == typeof(System.DBNull))
                {
                    aStatus = IADataStatusConstants.IADataIsNull;
                }
                else
                {
                    object aValue = aCell.Value;
                    try
                    {
                        result = Convert.ToDouble(aValue);
                    }
                    catch (System.Exception ee)
                    {
                        // A value that cannot be converted leaves 0.0 with IADataConversionFailed,
                        // and that case is not reported.
                        aStatus = IADataStatusConstants.IADataConversionFailed;
                    }
                }
            }
            catch (System.Exception e)
            {
                object[] aParams = { e,
                            this,
                            IAExceptionCodes.IA_TXT_EX_RESVAL,
                            "BaseCommand",
                            "Getting a value",
                            true };
                IAReport.__e(aParams);
            }
            return result;
        }

        internal System.String GetFormattedValue(int onRow, int onCol, out IADataStatusConstants aStatus)
        {
            String result = "";
            aStatus = IADataStatusConstants.IADataStatusOK;
            _theSession.checkActiveSession();
            if (onCol >= _theCellset.Axes[0].Positions.Count
                || onRow >= _theCellset.Axes[1].Positions.Count)
            {
                object[] aParams = { null,
                            this,
                            IAExceptionCodes.IA_TXT_ERR_BOUNDS,
                          "BaseCommand - getFValue",
                          "Getting Grid Values"};
                throw new IAException(aParams, "Row,Column outside Grid Bounds");
            }
            try
            {
                ValmeVex.AdomdProxy.BICell aCell = _theCellset.Cells[onCol, onRow];
                // Passes back the server's formatted text as it is; the initial empty string is
                // kept only when the lookup fails.
                result = aCell.FormattedValue;
            }
            catch (System.Exception e)
            {
                object[] aParams = { e,
                            this,
                            IAExceptionCodes.IA_TXT_EX_RESFVAL,
                            "BaseCommand",
                            "Getting formatted value",
                            true };
                IAReport.__e(aParams);
            }
            return result;
        }


        /// <summary>
        /// Provides the cell property  at [col,row]
        /// </summary>
        /// <returns></returns>
        internal object GetCellProperty(int onRow, int onCol, IACellPropConstants aProperty)
        {
            object aValue = null;
            _theSession.checkActiveSession();
            // Same upper-bound check and [column, row] addressing as the other cell accessors.
            if (onCol >= _theCellset.Axes[0].Positions.Count
                || onRow >= _theCellset.Axes[1].Positions.Count)
            {
                object[] aParams = { null,
                            this,
                            IAExceptionCodes.IA_TXT_ERR_BOUNDS,
                          "BaseCommand - getCellProperty",
                          "Getting Cell Property"};
                throw new IAException(aParams, "Row,Column outside Grid Bounds");
            }
            try
            {
                ValmeVex.AdomdProxy.BICell aCell = _theCellset.Cells[onCol, onRow];
                if (aCell == null || aCell.Value == null)
                {
                    aValue = null;
                }
                else
                {
                    String z = aProperty.ToString();
                    // The property name to find is the enum member's name minus its first nine
                    // characters, compared case-sensitively with each cell property name.
                    String aTargetProperty = z.Substring(9);
                    ValmeVex.AdomdProxy.BICellPropertyCollection aCellPropertyCollection = aCell.CellProperties;
                    foreach (ValmeVex.AdomdProxy.BICellProperty aProp in aCellPropertyCollection)
                    {
                        // The first property whose name matches is returned at once.
                        if (aProp.Name == aTargetProperty)
                        {
                            aValue = aProp.Value;
                            return aValue;
                        }
                    }
                    // No matching name gives null, the same as an empty cell.
                    aValue = null;
                }
            }
            catch (System.Exception e)
            {
                object[] aParams = { e,
                            this,
                            IAExceptionCodes.IA_TXT_EX_CELLPROP,
                                        "BaseCommand",
                                        "Getting a cell property",
                                        true };
                IAReport.__e(aParams);
            }
            return aValue;
        }
        internal void SetValue(int onRow, int onCol, double aValue)
        {
            _theSession.checkActiveSession();
            if (onCol >= _theCellset.Axes[0].Positions.Count
                || onRow >= _theCellset.Axes[1].Positions.Count)
            {
                object[] aParams = { null,
                           this,
                           IAExceptionCodes.IA_TXT_ERR_BOUNDS,
                          "BaseCommand - setValue",
                          "Setting Grid Values"};
                throw new IAException(aParams, "Row,Column outside Grid Bounds");
            }
            try
            {
                ValmeVex.AdomdProxy.BICell aCell = _theCellset.Cells[onCol,onRow];
                // We cannot set the value or try this will always fail
            }
            catch (System.Exception e)
            {
                object[] aParams = { e,
                            this,
                            IAExceptionCodes.IA_TXT_EX_SETVAL,
                            "BaseCommand",
                            "Setting a value",
                            true };
                IAReport.__e(aParams);
            }
        }


        internal void SetFormattedValue(int onRow, int onCol, String aValue)
        {
            _theSession.checkActiveSession();
            if (onCol >= _theCellset.Axes[0].Positions.Count
                || onRow >= _theCellset.Axes[1].Positions.Count)
            {
                object[] aParams = { null,
                           this,
                           IAExceptionCodes.IA_TXT_ERR_BOUNDS,
                          "BaseCommand - setValue",
                          "Setting Formatted Grid Values"};
                throw new IAException(aParams, "Row,Column outside Grid Bounds");
            }
            try
            {
                ValmeVex.AdomdProxy.BICell aCell = _theCellset.Cells[onCol,onRow];
                // We cannot set the value or try this will always fail
            }
            catch (System.Exception e)
            {
                object[] aParams = { e,
                            this,
                            IAExceptionCodes.IA_TXT_EX_SETVAL,
                            "BaseCommand",
                            "Setting a formatted (string) value",
                            true };
                IAReport.__e(aParams);
            }
        }
        /// <summary>
        /// Cell Tuple comprises the members (or intersections) on axes and slicer axis
        /// </summary>
        /// <param name="onRow">Axis 2 / row indexed</param>
        /// <param name="onCol">Axis 1 / column indexed</param>
        /// <param name="byMethod"></param>
        internal void GetCellTuple(int onRow, int onCol, IABase.LoadDelegate byMethod)
        {
            _theSession.checkActiveSession();
            // Bounds are checked against both axes before any members are delivered.
            if (onCol >= _theCellset.Axes[0].Positions.Count
                || onRow >= _theCellset.Axes[1].Positions.Count)
            {
                object[] aParams = { null,
                            this,
                            IAExceptionCodes.IA_TXT_ERR_BOUNDS,
                          "BaseCommand - DrillCell",
                          "Getting Cell Details"};
                throw new IAException(aParams, "Row,Column outside Grid Bounds");
            }
            try
            {
                ValmeVex.AdomdProxy.BIPosition thePosition;
                // Lists the cell members on Axis 1 (columns)
                thePosition = _theCellset.Axes[0].Positions[onCol];
                foreach (ValmeVex.AdomdProxy.BIMember aMember in thePosition.Members)
                {
                    // Each member of the cell's column position gets an IABaseMembers built with
                    // IA_TO_SELF and byMethod. The object is discarded, so only what its
                    // constructor does with byMethod counts here.
                    global::IAEngine.IABaseMembers aCM = new
                    IABaseMembers(_theSession,
                        null, // for all dimensions
                        null, // for all hierarchies
                        null, // include all combo languages
                        aMember.UniqueName, // resync the tree with this member unique name
                        IABaseMembers.IA_TREEOPS.IA_TO_SELF,
                        byMethod);
                }
                // Lists the cell members on Axis 2 (rows)
                thePosition = _theCellset.Axes[1].Positions[onRow];
                foreach (ValmeVex.AdomdProxy.BIMember aMember in thePosition.Members)
                {
                    global::IAEngine.IABaseMembers aCM = new
                    IABaseMembers(_theSession,
                        null, // for all dimensions
                        null, // for all hierarchies
                        null, // include all combo languages
                        aMember.UniqueName, // resync the tree with this member unique name
                        IABaseMembers.IA_TREEOPS.IA_TO_SELF,
                        byMethod);
                }
                // Columns first, then rows, then the filter axis. A null filter axis fails here
                // after the column and row members have already been delivered.
                ValmeVex.AdomdProxy.BIAxis theSlicerAxis = _theCellset.FilterAxis;
                Hashtable hasht = new Hashtable();
                // Every position and member on the filter axis is included, so the slicer context
                // follows the axis members.
                foreach (ValmeVex.AdomdProxy.BIPosition aPosition in theSlicerAxis.Positions)
                {
                    foreach (ValmeVex.AdomdProxy.BIMember aMember in aPosition.Members)
                    {
                        global::IAEngine.IABaseMembers aCM = new
                        IABaseMembers(_theSession,
                            null, // for all dimensions
                            null, // for all hierarchies
                            null, // include all combo languages
                            aMember.UniqueName, // resync the tree with this member unique name
                            IABaseMembers.IA_TREEOPS.IA_TO_SELF,
                            byMethod);
                    }
                }

            }
            catch (System.Exception e)
            {
                object[] aParams = { e,
                            this,
                            IAExceptionCodes.IA_TXT_EX_DCELL,
                                        "BaseCommand",
                                        "Getting drill cell",
                                        true };
                IAReport.__e(aParams);
            }
        }

        /// <summary>
        /// Drill Through comprises a an exhaustive list of base identifiers and measures referenced by the members
        /// and values/spaces/null at the [Col,Row] cell location
        /// </summary>
        /// <param name="byMethod"></param>
        internal void GetDrillThroughFields(IABase.LoadDelegate byMethod)
        {
            try
            {
                _theSession.checkActiveSession();
                // Depends on executeMDX having run with forCells false; one call per field, with
                // the field name and three zeros.
                for (int i_1 = 0; i_1 < _theRecordset.FieldCount; i_1++)
                {
                    // Shape {name, 0, 0, 0}: only the name varies between calls.
                    object[] result = {
                     _theRecordset.GetName(i_1),
                     0,
                     0,
                     0
                    };
                    byMethod(result);
                }

            }
            catch (System.Exception e)
            {
                object[] aParams = { e,
                            this,
                            IAExceptionCodes.IA_TXT_EX_DFLD,
                                        "BaseCommand",
                                        "Getting drill record fields",
                                        true };
                IAReport.__e(aParams);
            }
        }
        /// <summary>
        /// Drill Through comprises a an exhaustive list of base identifiers and measures referenced by the members
        /// and values/spaces/null at the [Col,Row] cell location
        /// </summary>
        /// <param name="byMethod"></param>
        internal void GetDrillThrough(IABase.LoadDelegate byMethod)
        {
            try
            {
                _theSession.checkActiveSession();
                // Walks every result set; each starts with a new value array sized to its field
                // count.
                do
                {
                    // Within one result set this array is refilled for each row and passed again,
                    // so a delegate that keeps it sees it overwritten by the next row.
                    object[] result = new object[_theRecordset.FieldCount];
                    // The loop reads rows until Read returns false, and NextResult below then
                    // moves to the next set.
                    while (_theRecordset.Read())
                    {
                        for (int i_1 = 0; i_1 < _theRecordset.FieldCount; i_1++)
                        {
                            result[i_1] = _theRecordset.GetValue(i_1);
                        }
                        byMethod(result);
                    }
                } while (_theRecordset.NextResult());
            }
            catch (System.Exception e)
            {
                object[] aParams = { e,
                            this,
                            IAExceptionCodes.IA_TXT_EX_DREC,
                                        "BaseCommand",
                                        "Getting drill through",
                                        true };
                IAReport.__e(aParams);
            }
        }

        internal void CloseRecordSet()
        {
            // Closes only an open reader and keeps the reference, so TheReader still returns the
            // closed reader.
            if (_theRecordset != null && !_theRecordset.IsClosed)
            {
                _theRecordset.Close();
            }
        }
        /// <summary>
        /// One shared instance serves every command; its Split splits hierarchy and member unique
        /// names throughout the class.
        /// </summary>
        internal static IABracketNameRx _IABracketNameRx = new IABracketNameRx();
    }
}
