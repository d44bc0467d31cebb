namespace ValmeVex.AdomdProxy
{
    using System;
    using System.Collections.Generic;
    using System.Reflection;

    using Microsoft.AnalysisServices.AdomdClient;
    using ADO = ADODB;

    /// <summary>
    /// We only need to populate the dictionary once, no need to create an instance on demand.
    /// </summary>
    internal static class SchemaEnumMapping
    {
        #region Private_Members
        /// <summary>
        /// Dictionary of AdomdSchemaGuid to ADODB SchemaEnum.
        /// </summary>
        private static Dictionary<Guid, ADO.SchemaEnum?> _oSchemaMapDictionary;

        /// <summary>
        /// Dictionary for AdomdSchemaGuid to Mondrian schema rowset names.
        /// </summary>
        private static Dictionary<Guid, string> _oSchemaMondrianMapDictionary;

        /// <summary>
        /// Mondrian schema items.
        /// </summary>
        private static List<string> _oMDSchemaItems;

        /// <summary>
        /// Runs once per AppDomain before first use, so the lookups below never rebuild the maps.
        /// </summary>
        static SchemaEnumMapping()
        {
            _oMDSchemaItems = new List<string>(
                new string[] { "CUBES", "DIMENSIONS", "HIERARCHIES", "LEVELS", "MEASURES", "MEMBERS", "PROPERTIES", "SETS" });
            _oSchemaMapDictionary = new Dictionary<Guid, ADO.SchemaEnum?>();
            _oSchemaMondrianMapDictionary = new Dictionary<Guid, string>();

            // Every public static field of AdomdSchemaGuid is mapped by its field name.
            FieldInfo[] oFields = typeof(AdomdSchemaGuid).GetFields();

            string strMondrianPrefix = string.Empty;

            foreach (FieldInfo oField in oFields)
            {
                // Reads the static field's Guid value through reflection; the null target is
                // correct because the field is static.
                Guid oADOMDSchemaEnum = (Guid)typeof(AdomdSchemaGuid).InvokeMember(
                                                            oField.Name,
                                                            BindingFlags.GetField,
                                                            null,
                                                            null,
                                                            null);

                // Only the first field name mapped to a Guid is kept if two fields share the same
                // value.
                if (!_oSchemaMapDictionary.ContainsKey(oADOMDSchemaEnum))
                {
                    // The ADODB enum name is built from the field name, for example Cubes gives
                    // adSchemaCubes. If no ADODB member matches, the stored value is null.
                    _oSchemaMapDictionary.Add(oADOMDSchemaEnum, SchemaEnumMapping.StringToADODBSchemaEnum("adSchema" + oField.Name));
                }

                if(!_oSchemaMondrianMapDictionary.ContainsKey(oADOMDSchemaEnum))
                {
                    // The OLAP rowsets listed above get the MDSCHEMA_ prefix; everything else is
                    // treated as a DBSCHEMA_ rowset. For example, Levels gives MDSCHEMA_LEVELS.
                    strMondrianPrefix = (_oMDSchemaItems.Contains(oField.Name.ToUpper())) ? "MDSCHEMA_" : "DBSCHEMA_";
                    _oSchemaMondrianMapDictionary.Add(oADOMDSchemaEnum, string.Concat(strMondrianPrefix, oField.Name.ToUpper()));
                }
            }

            // ADO names the member-properties rowset (MDSCHEMA_PROPERTIES) by the short form.
            _oSchemaMapDictionary[AdomdSchemaGuid.MemberProperties] = ADO.SchemaEnum.adSchemaProperties;
        }
        #endregion Private_Members

        #region Public_Methods
        /// <summary>
        /// Gets the ADODB SchemaEnum based on AddomdSchemaGuid.
        /// </summary>
        /// <param name="oAdomdSchemaGuid"> Guid.</param>
        /// <returns> ADODB SchemaEnum.</returns>
        internal static ADO.SchemaEnum GetSchemaEnum(Guid oAdomdSchemaGuid)
        {
            // The dictionary indexer throws KeyNotFoundException for an unknown Guid; a known Guid
            // with no ADODB equivalent throws below instead.
            ADO.SchemaEnum? eSchemaEnum = _oSchemaMapDictionary[oAdomdSchemaGuid];

            if (null == eSchemaEnum)
            {
                throw new Exception("Cannot map AdomdSchemaGuid to SchemaEnum.");
            }

            return (ADO.SchemaEnum)eSchemaEnum;
        }

        /// <summary>
        /// Gets the matching Mondrian rowset name for the specified Guid.
        /// </summary>
        /// <param name="oAdomdSchemaGuid">
        /// The guid to be looked up.
        /// </param>
        /// <returns>
        /// The Mondrian specific rowset name.
        /// </returns>
        internal static string GetSchemaEnumMondrian(Guid oAdomdSchemaGuid)
        {
            string strRowsetName = String.Empty;

            // An unmapped Guid gives an empty string, not an exception.
            if (_oSchemaMondrianMapDictionary.ContainsKey(oAdomdSchemaGuid))
            {
                strRowsetName = _oSchemaMondrianMapDictionary[oAdomdSchemaGuid];
            }

            return strRowsetName;
        }
        #endregion Public_Methods

        #region Private_Methods
        /// <summary>
        /// Converts SchemaEnum string to ADODB SchemaEnum from string.
        /// </summary>
        /// <param name="strSchemaEnumName">String representation name.</param>
        /// <returns>Converted ADODB SchemaEnum.</returns>
        private static ADO.SchemaEnum? StringToADODBSchemaEnum(string strSchemaEnumName)
        {
            ADO.SchemaEnum? oSchemaEnum = null;
            // This is a linear scan with an exact, case-sensitive name match; the first matching
            // enum value wins.
            foreach (ADO.SchemaEnum oEnum in Enum.GetValues(typeof(ADO.SchemaEnum)))
            {
                if (oEnum.ToString().Equals(strSchemaEnumName))
                {
                    oSchemaEnum = oEnum;
                    break;
                }
            }

            return oSchemaEnum;
        }
        #endregion Private_Methods
    }
}
