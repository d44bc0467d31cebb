/*
 * Holds the metadata of one cube and hands out sessions bound to it. The three-argument
 * constructor fills the cube's type, dates, update authors and catalog name from a positional row
 * array. Drill-through, write, SQL and linkable flags are not part of that row: the first read of
 * WriteAllowed or DrillThroughEnabled triggers _load_properties, which queries IABaseCubes once
 * and may overwrite the constructor's values. The custom rollup value is fetched separately on
 * first use and cached with its own flag.
 */
using System;
using System.Data;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using IAEngine;
using IAEngine.IAEngineEnum;
using IAEngine.IAEngineMDX;
using IAEngine.IAUserSession;

namespace IAEngine.IAMetadata
{
    [ComVisible(true)]
    [ClassInterface(ClassInterfaceType.AutoDual)]
    public class IACube : IARoot, IIACube
    {
        private string _theCatalogName;
        private string _theCubeType;
        private string _theCubeGUID;
        private DateTime _theCreateDate;
        private DateTime _theLastSchemaUpdate;
        private string _theSchemaUpdateBy;
        private DateTime _theLastDataUpdate;
        private string _theDataUpdateBy;
        private bool _isDrillEnabled = false;
        private bool _isLinkable;
        private bool _isWriteEnabled = false;
        private bool _isSQLEnabled = false;

        /// <summary>
        /// Cached custom rollup value; it is meaningful only while _custom_rollup_settings_known is
        /// true.
        /// </summary>
        private int _custom_rollup_settings;
        private bool _custom_rollup_settings_known = false;

        public IACube()
            : base(null)
        {

        }

        public IACube(IARoot sender)
            : base(sender)
        {
        }

        /// <summary>
        /// The whole array goes to the base constructor; this body reads only index 4 onward: 4 is
        /// the cube type, 5 to 7 are dates, and 8 to 10 are read only when the array has more than
        /// eight entries. A null entry keeps the field's current value.
        /// </summary>
        public IACube(IARoot sender, object[] oParams)
            : base(sender, oParams)
        {

            if (oParams != null)
            {
                _theCubeType = oParams[4] != null ? oParams[4].ToString() : _theCubeType;
                // A value Convert.ToDateTime cannot convert is swallowed, leaving the date at its
                // default (DateTime.MinValue for an unset field) rather than failing construction.
                try
                {
                    _theCreateDate = oParams[5] != null ? Convert.ToDateTime(oParams[5]) : _theCreateDate;
                }
                catch{}

                try
                {
                    _theLastSchemaUpdate = oParams[6] != null ? Convert.ToDateTime(oParams[6]) : _theLastSchemaUpdate;
                }
                catch { }

                try
                {
                    _theLastDataUpdate = oParams[7] != null ? Convert.ToDateTime(oParams[7]) : _theLastDataUpdate;
                }
                catch { }

                if (oParams.Length > 8)
                {
                    _theSchemaUpdateBy = oParams[8] != null ? oParams[8].ToString() : _theSchemaUpdateBy;
                    _theDataUpdateBy = oParams[9] != null ? oParams[9].ToString() : _theDataUpdateBy;
                    _theCatalogName = oParams[10] != null ? oParams[10].ToString() : _theCatalogName;
                }
            }
        }

        public IACatalog Catalog
        {
            [System.Diagnostics.DebuggerNonUserCode()]
            get
            {
                return ((IACatalog)myCatalog);
            }
        }

        public string CatalogName
        {
            [System.Diagnostics.DebuggerNonUserCode()]
            get
            {
                return _theCatalogName;
            }
        }

        public DateTime GetCreatedOn()
        {
            return CreatedOn;
        }

        public DateTime CreatedOn
        {
            [System.Diagnostics.DebuggerNonUserCode()]
            get
            {
                return _theCreateDate;
            }
        }

        public string GetCubeType()
        {
            return CubeType;
        }

        public string CubeType
        {
            [System.Diagnostics.DebuggerNonUserCode()]
            get
            {
                return _theCubeType;
            }
        }

        /// <summary>
        /// Exact, case-sensitive match on the type string, so "virtual cube" or extra spaces give
        /// false.
        /// </summary>
        public bool IsVirtualCube
        {
            get
            {
                return _theCubeType == "VIRTUAL CUBE";
            }
        }

        /// <summary>
        /// The first read asks IABaseCubes for the rollup value and caches it; any nonzero value
        /// means true.
        /// </summary>
        public bool HasCustomRollup
        {
            get
            {
                if (!_custom_rollup_settings_known)
                {
                    _custom_rollup_settings = IABaseCubes.GetCustomRollup(this, (IABaseConnection)onConnection(), myCatalogName, Name);
                    _custom_rollup_settings_known = true;
                }
                return _custom_rollup_settings != 0;
            }
            // Sets only the known flag, not the value: assigning false makes the next read query
            // again, and assigning true keeps whatever value is cached.
            [System.Diagnostics.DebuggerNonUserCode()]
            set
            {
                _custom_rollup_settings_known = value;
            }
        }

        /// <summary>
        /// Reading goes through HasCustomRollup, so it can trigger the query; a cached 0 and "no
        /// rollup" both return 0.
        /// </summary>
        public int CustomRollupSettings
        {
            get
            {
                if (HasCustomRollup)
                    return _custom_rollup_settings;
                return 0;
            }
            // Stores the value and marks it known, so no query follows: after setting 5, the
            // getter returns 5 straight from the cache.
            [System.Diagnostics.DebuggerNonUserCode()]
            set
            {
                _custom_rollup_settings = value;
                _custom_rollup_settings_known = true;
            }
        }

        public string GetDataUpdatedBy()
        {
            return DataUpdatedBy;
        }

        public string DataUpdatedBy
        {
            [System.Diagnostics.DebuggerNonUserCode()]
            get
            {
                return _theDataUpdateBy;
            }
        }

        public DateTime LastDataUpdate
        {
            [System.Diagnostics.DebuggerNonUserCode()]
            get
            {
                return _theLastDataUpdate;
            }
        }

        public string SchemaUpdatedBy
        {
            [System.Diagnostics.DebuggerNonUserCode()]
            get
            {
                return _theSchemaUpdateBy;
            }
        }

        public DateTime LastSchemaUpdate
        {
            [System.Diagnostics.DebuggerNonUserCode()]
            get
            {
                return _theLastSchemaUpdate;
            }
        }

        public bool IsWriteAllowed()
        {
            return WriteAllowed;
        }

        /// <summary>
        /// Loads the cube properties on first access; later reads use the cached flag.
        /// </summary>
        public bool WriteAllowed
        {
            get
            {
                _load_properties();
                return _isWriteEnabled;
            }
        }

        public bool DrillThroughEnabled
        {
            get
            {
                _load_properties();
                return _isDrillEnabled;
            }
        }

        public IASession CreateSession()
        {
            return new IASession(this);
        }

        #region Additional Indigo C# Properties

        /// <summary>
        /// Set once and never cleared, so the property query runs at most once per cube instance.
        /// </summary>
        private bool __properties_loaded = false;

        /// <summary>
        /// The flag is set before the query, so if GetCubeProperties throws, later calls return at
        /// once and the flags keep their defaults. The result is read as a table: row 0 holds
        /// property names, row 1 holds their values, and each column is one property.
        /// </summary>
        internal void _load_properties()
        {
            if (__properties_loaded)
                return;
            __properties_loaded = true;

            object[,] cubeProperties = IABaseCubes.GetCubeProperties(this, (IABaseConnection)onConnection(), myCatalogName, Name);
            for (int i = 0; i < cubeProperties.GetLength(1); i++)
            {
                try
                {
                    // A DBNull name becomes an empty string, which Enum.Parse rejects; the catch
                    // below then skips that column.
                    string cubeProperty = Convert.IsDBNull(cubeProperties[0, i]) ? "" : cubeProperties[0, i].ToString();
                    // Enum.Parse is case-sensitive here, so a name outside CubeProperties throws
                    // and is skipped rather than stopping the loop.
                    IABaseCubes.CubeProperties enumVal = ((IABaseCubes.CubeProperties)Enum.Parse(typeof(IABaseCubes.CubeProperties), cubeProperty));

                    switch (enumVal)
                    {
                        case IABaseCubes.CubeProperties.CATALOG_NAME:
                            _theCatalogName = cubeProperties[1,i].ToString();
                            break;
                        case IABaseCubes.CubeProperties.CUBE_TYPE:
                            _theCubeType = cubeProperties[1,i].ToString();
                            break;
                        case IABaseCubes.CubeProperties.CUBE_GUID:
                            _theCubeGUID = cubeProperties[1,i].ToString();
                            break;
                        case IABaseCubes.CubeProperties.CREATED_ON:
                            // An empty value leaves the earlier date in place; any non-empty value
                            // must already be a DateTime or the cast throws and the column is
                            // skipped.
                            if (cubeProperties[1,i].ToString() != "")
                                _theCreateDate = (DateTime)cubeProperties[1,i];
                            break;
                        case IABaseCubes.CubeProperties.LAST_SCHEMA_UPDATE:
                            if (cubeProperties[1,i].ToString() != "")
                                _theLastSchemaUpdate = (DateTime)cubeProperties[1,i];
                            break;
                        case IABaseCubes.CubeProperties.SCHEMA_UPDATED_BY:
                            _theSchemaUpdateBy = cubeProperties[1,i].ToString();
                            break;
                        case IABaseCubes.CubeProperties.LAST_DATA_UPDATE:
                            if (cubeProperties[1,i].ToString() != "")
                                _theLastDataUpdate = (DateTime)cubeProperties[1,i];
                            break;
                        case IABaseCubes.CubeProperties.DATA_UPDATED_BY:
                            _theDataUpdateBy = cubeProperties[1,i].ToString();
                            break;
                        case IABaseCubes.CubeProperties.IS_DRILLTHROUGH_ENABLED:
                            _isDrillEnabled = (bool)cubeProperties[1,i];
                            break;
                        case IABaseCubes.CubeProperties.IS_LINKABLE:
                            _isLinkable = (bool)cubeProperties[1,i];
                            break;
                        case IABaseCubes.CubeProperties.IS_WRITE_ENABLED:
                            _isWriteEnabled = (bool)cubeProperties[1,i];
                            break;
                        // Both IS_SQL_ENABLED and IS_SQL_ALLOWED write the same field, so
                        // whichever column comes later in the table wins.
                        case IABaseCubes.CubeProperties.IS_SQL_ENABLED:
                            _isSQLEnabled = (bool)cubeProperties[1,i];
                            break;
                        case IABaseCubes.CubeProperties.IS_SQL_ALLOWED:
                            _isSQLEnabled = (bool)cubeProperties[1,i];
                            break;
                        default:
                            break;
                    }
                }
                catch
                {

                }
            }
        }
        /// <summary>
        /// The cube reports its own Name as the cube name and itself as the cube object for this
        /// tree.
        /// </summary>
        internal override string myCubeName
        {
            get
            {
                return Name;
            }
        }
        internal override object myCube
        {
            get
            {
                return this;
            }
        }
        #endregion Additional Indigo C# Properties
    }
}
