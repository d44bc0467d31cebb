/*
 * Lazily loads the cubes of a connection's database into the shared indexed and keyed lists. For
 * ADOMDDBV8 it reads an ADO cubes schema recordset, and for AdomdClientV9 and Mondrian it reads
 * the AdomdConnection's Cubes collection. The integer indexer and enumeration force a full load
 * through ReadAllData, while the string indexer fetches a single cube on a key miss and caches it
 * under its Name. Count, through the base class, calls ReadAllData in count-only mode, which
 * queries the provider without building BICubeDef objects.
 */
namespace ValmeVex.AdomdProxy
{
    using System;
    using Microsoft.AnalysisServices.AdomdClient;
    using ADO = ADODB;

    /// <summary>
    /// Class represents an ADO MD.Net CubeDef collection.
    /// </summary>
    public class BICubeDefCollection : BICollectionBase<BICubeDef>
    {
        #region Private_Members
        /// <summary>
        /// Member for BIConnection object
        /// </summary>
        private BIConnection _oBIConnection;

        /// <summary>
        /// Stores ADOMD CubeDefCollection object
        /// </summary>
        private object _oADOMDCubeDefCollection;
        #endregion Private_Members

        #region Constructor_and_Destructor
        /// <summary>
        /// Constructs a BICellDefCollection that wraps an ADO CubeDef collection.
        /// </summary>
        /// <param name="oADOMDCubeDefCollection">
        /// ADO CubeDef collection object to wrap.
        /// </param>
        internal BICubeDefCollection(object oADOMDCubeDefCollection, BIConnection oBIConnection)
        {
            // The provider type copied from the connection picks the ADO or ADOMD.Net branch in
            // every lookup below. Any other value leaves the string indexer returning null and
            // ReadAllData returning the base's -1.
            this.AdomdType = oBIConnection.AdomdType;

            this._oADOMDCubeDefCollection = oADOMDCubeDefCollection;
            this._oBIConnection = oBIConnection;
        }
        #endregion Constructor_and_Destructor

        #region Public_Indexers
        /// <summary>
        /// Returns BICubeDef object.
        /// </summary>
        /// <param name="index">
        /// Index of BICubeDef object in collection.
        /// </param>
        public BICubeDef this[int index]
        {
            get
            {
                // Loads every cube on first use, and later calls return early because
                // AllDataLoaded is set. An index past the loaded cubes throws
                // ArgumentOutOfRangeException from the list.
                this.ReadAllData(false);
                return this.IndexedCollection[index];
            }
        }

        /// <summary>
        /// Returns BICubeDef object.
        /// </summary>
        /// <param name="strCubeDefName">
        /// Name of Cube - e.g. "TestCube".
        /// </param>
        public BICubeDef this[string strCubeDefName]
        {
            get
            {
                BICubeDef oBICubeDef = null;

                //Search KeyedCollection first.
                if (this.KeyedCollection.ContainsKey(strCubeDefName))
                {
                    oBICubeDef = this.KeyedCollection[strCubeDefName];
                }
                else
                {
                    // Restrictions follow the OLE DB cubes schema order: catalog, then schema
                    // (left unrestricted), then cube name.
                    object[] podRestrictions = new object[]
                        {
                            this._oBIConnection.Database
                            , null
                            , strCubeDefName
                        };

                    if (this.AdomdType == AdomdTypeEnum.ADOMDDBV8)
                    {
                        ADO.Recordset oRecordSet = ((ADODBConnectionProxy)_oBIConnection.ADOMDBaseObject).GetSchemaRecordSet(ADO.SchemaEnum.adSchemaCubes, podRestrictions);

                        // Each matching row replaces the previous result, so the last row wins,
                        // and with no rows the result stays null.
                        while (!oRecordSet.EOF)
                        {
                            oBICubeDef = new BICubeDef(oRecordSet.Fields, this._oBIConnection);
                            oRecordSet.MoveNext();
                        }

                        oRecordSet.Close();
                        oRecordSet = null;
                    }
                    else if (AdomdTypeEnum.AdomdClientV9 == this.AdomdType
                        || AdomdTypeEnum.Mondrian == this.AdomdType)
                    {
                        oBICubeDef = new BICubeDef(((AdomdConnection)(this._oBIConnection.ADOMDConnectionObject)).Cubes[strCubeDefName], this._oBIConnection);
                    }
                }

                // Only a cube that was found is cached. AddCollectionItem ignores a key that is
                // already present, so the keyed and indexed lists stay in step.
                if (null != oBICubeDef)
                {
                    this.AddCollectionItem(oBICubeDef.Name, oBICubeDef);
                }

                return oBICubeDef;
            }
        }
        #endregion Public_Indexers

        #region Protected_Methods
        /// <summary>
        /// Reads all data values from ADO MD.
        /// </summary>
        /// <param name="bCountOnly">
        /// Return just the number of items.
        /// </param>
        /// <returns>
        /// The number of cubes.
        /// </returns>
        protected override int ReadAllData(bool bCountOnly)
        {
            // Once the collection is loaded, Count takes the indexed list's size or its cached
            // value, so this return cannot loop back into ReadAllData.
            if (this.AllDataLoaded)
            {
                return this.Count;
            }

            // With bCountOnly false, the base clears both lists and marks the collection loaded
            // before any item is added. With true, it changes nothing and returns -1.
            int iCount = base.ReadAllData(bCountOnly);
            BICubeDef oBICubeDefCurr = null;

            if (AdomdTypeEnum.ADOMDDBV8 == this.AdomdType)
            {
                object[] podRestrictions = new object[]
                    {
                        this._oBIConnection.Database
                        , null
                        , null
                    };

                ADODB.Recordset oRecordSet = ((ADODBConnectionProxy)this._oBIConnection.ADOMDBaseObject).GetSchemaRecordSet(ADODB.SchemaEnum.adSchemaCubes, podRestrictions);
                // ADO's RecordCount can be -1 when the cursor cannot report it, and that value is
                // then returned as the count.
                iCount = oRecordSet.RecordCount;

                if (!bCountOnly)
                {
                    while (!oRecordSet.EOF)
                    {
                        // Both lists were just cleared, so this check skips a row whose CUBE_NAME
                        // is already keyed, such as a name repeated within the recordset.
                        if (!this.KeyedCollection.ContainsKey(oRecordSet.Fields["CUBE_NAME"].Value.ToString()))
                        {
                            oBICubeDefCurr = new BICubeDef(oRecordSet.Fields, this._oBIConnection);
                            this.AddCollectionItem(oBICubeDefCurr.Name, oBICubeDefCurr);
                        }

                        oRecordSet.MoveNext();
                    }
                }

                oRecordSet.Close();
                oRecordSet = null;
            }
            else if (AdomdTypeEnum.AdomdClientV9 == this.AdomdType
                || AdomdTypeEnum.Mondrian == this.AdomdType)
            {
                // The base returns -1 (unknown); counting starts from zero.
                iCount = 0;
                // Count-only mode still walks the whole Cubes collection but builds no BICubeDef
                // objects. Unlike the ADO branch, only CubeType.Cube entries are counted, e.g. two
                // cubes and three dimension cubes give 2.
                foreach (Microsoft.AnalysisServices.AdomdClient.CubeDef oCube in ((AdomdConnection)this._oBIConnection.ADOMDConnectionObject).Cubes)
                {
                    // Only regular cubes are loaded; dimension cubes are skipped.
                    if (oCube.Type == CubeType.Cube)
                    {
                        ++iCount;

                        if (!bCountOnly && !this.KeyedCollection.ContainsKey(oCube.Name))
                        {
                            oBICubeDefCurr = new BICubeDef(oCube, this._oBIConnection);
                            this.AddCollectionItem(oBICubeDefCurr.Name, oBICubeDefCurr);
                        }
                    }
                }
            }

            return iCount;
        }
        #endregion Protected_Methods
    }
}
