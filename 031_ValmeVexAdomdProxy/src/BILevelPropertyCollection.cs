/*
 * Holds the properties of one level, read from the properties schema rowset restricted to the
 * level's catalog, cube and unique name. For ADOMDDBV8 this is an ADO recordset, and for
 * AdomdClientV9 and Mondrian it is the rows of the MemberProperties schema DataSet.
 * GetLevelPropertiesRecordSet builds that query, and both indexers and ReadAllData consume its
 * result. ReadAllData always performs a full load, even when the base Count asks for a count only.
 * Items are keyed by Name on the ADO path, but by the level unique name plus the bracketed
 * property name on the ADOMD.Net path.
 */
namespace ValmeVex.AdomdProxy
{
    using System;
    using System.Data;
    using Microsoft.AnalysisServices.AdomdClient;
    using ADO = ADODB;

    /// <summary>
    /// Class representing a collection of ADO MD.Net LevelProperty objects.
    /// </summary>
    public class BILevelPropertyCollection : BICollectionBase<BILevelProperty>
    {
        #region Private_Members
        /// <summary>
        /// Stores ADOMD LevelPropertyCollection object.
        /// </summary>
        private object _oADOMDLevelPropertyCollection;

        /// <summary>
        /// Stores BILevel object.
        /// </summary>
        private BILevel _oBILevel;
        #endregion Private_Members

        #region Public_Indexers
        /// <summary>
        /// Returns BILevelProperty object.
        /// </summary>
        /// <param name="index">
        /// Index of BILevelProperty object in collection.
        /// </param>
        public BILevelProperty this[int index]
        {
            get
            {
                // Forces the full load on first access. An index beyond the loaded properties
                // throws ArgumentOutOfRangeException.
                this.ReadAllData(false);
                return this.IndexedCollection[index];
            }
        }

        /// <summary>
        /// Returns BILevelProperty object.
        /// </summary>
        /// <param name="strProperty">
        /// Name of property - eg: [Time].[Calendar].[Costing Month] with Memeber_Caption
        /// </param>
        public BILevelProperty this[string strProperty]
        {
            get
            {
                BILevelProperty oPropertyNext = null;

                // The key must match the provider's form, e.g.
                // "[Time].[Calendar].[Month].[Caption]" for ADOMD.Net but just "Caption" for ADO.
                if (this.KeyedCollection.ContainsKey(strProperty))
                {
                    oPropertyNext = this.KeyedCollection[strProperty];
                }
                else
                {
                    // On a miss, the schema is queried again with a property name restriction. The
                    // property found is returned but not added to the collection.
                    object oLevelPropertyRecordSet = this.GetLevelPropertiesRecordSet(_oBILevel.UniqueName, strProperty);

                    if (AdomdTypeEnum.ADOMDDBV8 == this.AdomdType)
                    {
                        // Built from the recordset's current row, which is the first matching row
                        // of the freshly opened recordset.
                        oPropertyNext = new BILevelProperty(((ADO.Recordset)oLevelPropertyRecordSet).Fields, this._oBILevel);
                        ((ADO.Recordset)oLevelPropertyRecordSet).Close();
                        oLevelPropertyRecordSet = null;
                    }
                    else if ((AdomdTypeEnum.AdomdClientV9 == this.AdomdType
                        || AdomdTypeEnum.Mondrian == this.AdomdType)
                        && 0 < ((DataRowCollection)oLevelPropertyRecordSet).Count)
                    {
                        // Only the first returned row is used. No rows, or any other provider
                        // type, yields null.
                        oPropertyNext = new BILevelProperty(((DataRowCollection)oLevelPropertyRecordSet)[0], this._oBILevel);
                    }
                }

                return oPropertyNext;
            }
        }
        #endregion Public_Indexers

        #region Constructor_and_Destructor
        /// <summary>
        /// Constructs a BILevelPropertyCollection that wraps ADO MD.Net LevelProperty collection.
        /// </summary>
        /// <param name="oADOMDLevelPropertyCollection">
        /// ADO MD.Net LevelProperty collection object that needs to be wrapped.
        /// </param>
        internal BILevelPropertyCollection(object oADOMDLevelPropertyCollection, BILevel oParentBILevel)
        {
            this._oADOMDLevelPropertyCollection = oADOMDLevelPropertyCollection;
            this._oBILevel = oParentBILevel;
            this.AdomdType = this._oBILevel.AdomdType;
        }
        #endregion Constructor_and_Destructor

        #region Protected_Methods

        /// <summary>
        /// Reads all data values from ADO MD.
        /// </summary>
        /// <param name="bCountOnly">
        /// Ignored; all data is always read.
        /// </param>
        /// <returns>
        /// The number of level properties.
        /// </returns>
        protected override int ReadAllData(bool bCountOnly)
        {
            // Forcing a full read means Count's count-only call also fills both lists and sets
            // AllDataLoaded.
            bCountOnly = false;

            if (this.AllDataLoaded)
            {
                return this.Count;
            }

            int iCount = base.ReadAllData(bCountOnly);
            // The base has cleared the lists and set AllDataLoaded. Its -1 return is replaced so
            // that counting starts at zero.
            iCount = 0;

            BILevelProperty oBILevelPropertyCurr = null;
            object oLevelPropertyRecordSet = this.GetLevelPropertiesRecordSet(_oBILevel.UniqueName, null);

            if (AdomdTypeEnum.ADOMDDBV8 == this.AdomdType)
            {
                // The ADO count is the recordset's RecordCount. It includes rows later skipped as
                // duplicates and can be -1 when the cursor cannot report it.
                iCount = ((ADO.Recordset)oLevelPropertyRecordSet).RecordCount;

                if (!bCountOnly)
                {
                    while (!((ADO.Recordset)oLevelPropertyRecordSet).EOF)
                    {
                        // Items are keyed by Name here, so a repeated PROPERTY_NAME keeps its
                        // first row.
                        if (!this.KeyedCollection.ContainsKey(((ADO.Recordset)oLevelPropertyRecordSet).Fields["PROPERTY_NAME"].Value.ToString()))
                        {
                            oBILevelPropertyCurr = new BILevelProperty(((ADO.Recordset)oLevelPropertyRecordSet).Fields, this._oBILevel);
                            this.AddCollectionItem(oBILevelPropertyCurr.Name, oBILevelPropertyCurr);
                        }

                        ((ADO.Recordset)oLevelPropertyRecordSet).MoveNext();
                    }
                }

                ((ADO.Recordset)oLevelPropertyRecordSet).Close();
                oLevelPropertyRecordSet = null;
            }
            else if (AdomdTypeEnum.AdomdClientV9 == this.AdomdType
                    || AdomdTypeEnum.Mondrian == this.AdomdType)
            {
                if (!bCountOnly)
                {
                    foreach (DataRow oRow in ((DataRowCollection)oLevelPropertyRecordSet))
                    {
                        const short MemberProperty = 1;
                        // Only rows whose PROPERTY_TYPE is 1 are taken, and unboxing to short
                        // requires the column to hold an Int16. Each added row raises the count,
                        // so rows of other types and repeated names are not counted.
                        if ((MemberProperty == (short)oRow["PROPERTY_TYPE"])
                            && !this.KeyedCollection.ContainsKey(_oBILevel.UniqueName + ".[" + oRow["PROPERTY_NAME"].ToString() + "]"))
                        {
                            oBILevelPropertyCurr = new BILevelProperty(oRow, this._oBILevel);
                            // Keyed by UniqueName, which matches the key tested just above.
                            this.AddCollectionItem(oBILevelPropertyCurr.UniqueName, oBILevelPropertyCurr);
                            iCount++;
                        }
                    }
                }
            }

            return iCount;
        }
        #endregion Protected_Methods

        #region Private_Methods
        /// <summary>
        /// Executes the appropriate GetSchemaDataSet (ADOMD.Net) or GetSchemaRecordSet (ADOMD).
        /// </summary>
        /// <param name="strLevelName">
        /// Unique name of the level.
        /// </param>
        /// <param name="strPropertyName">
        /// Name of the property, or null for all properties.
        /// </param>
        /// <returns>
        /// An ADODB Recordset or a DataRowCollection, depending on the provider.
        /// </returns>
        private object GetLevelPropertiesRecordSet(string strLevelName, string strPropertyName)
        {
            object oGetSchemaResult = null;

            // Nine restrictions in the MDSCHEMA_PROPERTIES order: catalog, schema, cube,
            // dimension, hierarchy, level unique name, member, property type and property name.
            // Null positions are unrestricted.
            object[] podRestrictions = new object[]
                    {
                        this._oBILevel.BIConnectionObject.Database
                        , null
                        , this._oBILevel.ParentHierarchy.ParentDimension.ParentBICubeDefObject.Name
                        , null
                        , null
                        , strLevelName
                        , null
                        , null
                        , strPropertyName
                    };

            if (AdomdTypeEnum.ADOMDDBV8 == this.AdomdType)
            {
                oGetSchemaResult = ((ADODBConnectionProxy)this._oBILevel.BIConnectionObject.ADOMDBaseObject).GetSchemaRecordSet(ADODB.SchemaEnum.adSchemaProperties, podRestrictions);
            }
            else if (AdomdTypeEnum.AdomdClientV9 == this.AdomdType
                || AdomdTypeEnum.Mondrian == this.AdomdType)
            {
                // Requires the connection's proxy to be an AdomdClientV9ConnectionProxy wrapping
                // an AdomdConnection, for both the ADOMD.Net and Mondrian types.
                AdomdConnection oConnection = (AdomdConnection)((AdomdClientV9ConnectionProxy)this._oBILevel.BIConnectionObject.ADOMDBaseObject).ADOMDObject;
                DataSet oDataSet = oConnection.GetSchemaDataSet(AdomdSchemaGuid.MemberProperties, podRestrictions);
                // Only the first table of the returned DataSet is read.
                oGetSchemaResult = oDataSet.Tables[0].Rows;
            }

            // Returns null for any other provider type. The callers check the type before casting
            // the result.
            return oGetSchemaResult;
        }

        #endregion Private_Methods
    }
}
