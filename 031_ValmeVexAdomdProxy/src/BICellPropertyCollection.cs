using System;

namespace ValmeVex.AdomdProxy
{
    /// <summary>
    /// Implements the BICellPropertyCollection class.
    /// </summary>
    public class BICellPropertyCollection : BICollectionBase<BICellProperty>
    {        
        #region Fields

        /// <summary>
        /// Parent BICell.
        /// </summary>
        private BICell _oParentBICell;
        #endregion

        #region INTERNAL METHODS
        internal BICellPropertyCollection(object oADOMDCellPropertyCollection, BICell oParentBICell)
        {
            _oParentBICell = oParentBICell;
            AdomdType = oParentBICell.AdomdType;
            
            // The legacy path wraps ADODB properties, while V9 and Mondrian wrap client cell
            // properties; any other type leaves the collection empty but still marks it loaded.
            if (AdomdTypeEnum.ADOMDDBV8 == AdomdType)
            {
                foreach (ADODB.Property oADODBCellProperty in ((ADODB.Properties)oADOMDCellPropertyCollection))
                {
                    IndexedCollection.Add(new BICellProperty(oADODBCellProperty, oParentBICell));
                }
            }
            else if (AdomdTypeEnum.AdomdClientV9 == AdomdType || AdomdTypeEnum.Mondrian == AdomdType)
            {
                foreach (Microsoft.AnalysisServices.AdomdClient.CellProperty oADOMDCellProperty in (Microsoft.AnalysisServices.AdomdClient.CellPropertyCollection)oADOMDCellPropertyCollection)
                {
                    IndexedCollection.Add(new BICellProperty(oADOMDCellProperty, oParentBICell));
                }
            }
            AllDataLoaded = true;
        }
        #endregion

        /// <summary>
        /// Gets a BICellProperty given its index.
        /// </summary>
        /// <param name="index">Specifies the index for the BICellProperty to be retrieved.</param>
        /// <returns>The requested BICellProperty.</returns>
        public BICellProperty this[int index]
        {
            get { return IndexedCollection[index]; }
        }

        /// <summary>
        /// Gets a BICellProperty with a given name.
        /// </summary>
        /// <param name="index">Specifies the name of the BICellProperty to be retrieved.</param>
        /// <returns>The requested BICellProperty.</returns>
        public BICellProperty this[string index]
        {
            get
            {
                BICellProperty oReturnBICellProperty = null;
                // Scan through the Indexed Collection to find.
                foreach (BICellProperty oBICellProperty in IndexedCollection)
                {
                    if (oBICellProperty.Name.Equals(index))
                    {
                        oReturnBICellProperty = oBICellProperty;
                        break;
                    }
                }
                return oReturnBICellProperty;
            }
        }


        #region OVERRIDES

        /// <summary>
        /// Because the constructor marks all data loaded, this normally returns the current Count
        /// at once.
        /// </summary>
        protected override int ReadAllData(bool bCountOnly)
        {
            if (AllDataLoaded)
                return Count;

            int iRows = base.ReadAllData(bCountOnly);

            iRows = IndexedCollection.Count;

            return iRows;
        }

        #endregion
    }
}
