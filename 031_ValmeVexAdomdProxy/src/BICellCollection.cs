using ValmeVex.Utility;

namespace ValmeVex.AdomdProxy
{
    /// <summary>
    /// Summary description for BICellCollection.
    /// </summary>
    public class BICellCollection : BICollectionBase<BICell>
    {
        #region Fields
        private object _oADOMDCellCollectionObject;

        /// <summary>
        /// parent BICellSet
        /// </summary>
        private BICellSet _oParentBICellSet;
        #endregion

        #region CONSTRUCTORS
        /// <summary>
        /// constructor
        /// </summary>
        /// <param name="oADOMDCellCollection"></param>
        internal BICellCollection(object oADOMDCellCollection, BICellSet oParentBICellSet)
        {
            _oParentBICellSet = oParentBICellSet;
            AdomdType = oParentBICellSet.AdomdType;
            _oADOMDCellCollectionObject = oADOMDCellCollection;

            // The V9 and Mondrian paths take the real cell count from the client collection.
            if (AdomdTypeEnum.AdomdClientV9 == AdomdType || AdomdTypeEnum.Mondrian == AdomdType)
            {
                Count = ((Microsoft.AnalysisServices.AdomdClient.CellCollection)_oADOMDCellCollectionObject).Count;
            }
            else if (AdomdTypeEnum.ADOMDDBV8 == AdomdType)
            {
                // For the legacy path the count is the product of the position counts on all axes,
                // e.g. 3 columns by 4 rows gives 12. With no axes the count stays 0, and an axis
                // with 0 positions makes every later product 0.
                Count = 0;
                ADOMD.Axis oADODMDAxis = null;
                // calculate the maximum possible number of cells by multiplying the number of positions on each axis
                for (int i = 0; i < ((ADOMD.ICellset)((ADOMD.Cellset)_oADOMDCellCollectionObject)).Axes.Count; i++)
                {
                    oADODMDAxis = ((ADOMD.ICellset)((ADOMD.Cellset)_oADOMDCellCollectionObject)).Axes[i];
                    Count = (i == 0) ? oADODMDAxis.Positions.Count : Count * oADODMDAxis.Positions.Count;
                    InteropServicesHelper.ReleaseComObject(oADODMDAxis);
                }
                // The Axes collection itself is released after each axis, so no COM reference
                // outlives the constructor.
                InteropServicesHelper.ReleaseComObject(((ADOMD.ICellset)((ADOMD.Cellset)_oADOMDCellCollectionObject)).Axes);
            }


            // All data is marked loaded, so ReadAllData returns this precomputed count without
            // enumerating cells.
            AllDataLoaded = true;
        }

        #endregion

        /// <summary>
        /// Returns the cell at an ordinal, the first axis varying fastest.
        /// </summary>
        public BICell this[int index]
        {
            get { return GetCell(index); }
        }

        /// <summary>
        /// Returns the cell at a column position and a row position.
        /// </summary>
        public BICell this[int iColumn, int iRow]
        {
            get { return GetCell(iColumn, iRow); }
        }

        private BICell GetCell(params int[] oIndexes)
        {
            object oCell = null;
            if (AdomdTypeEnum.ADOMDDBV8 == AdomdType)
            {
                oCell = ((ADOMD.Cellset)_oADOMDCellCollectionObject)[System.Array.ConvertAll(oIndexes, i => (object)i)];
            }
            else if (AdomdTypeEnum.AdomdClientV9 == AdomdType || AdomdTypeEnum.Mondrian == AdomdType)
            {
                Microsoft.AnalysisServices.AdomdClient.CellCollection oCells = (Microsoft.AnalysisServices.AdomdClient.CellCollection)_oADOMDCellCollectionObject;
                oCell = oIndexes.Length == 1 ? oCells[oIndexes[0]] : oCells[oIndexes[0], oIndexes[1]];
            }
            return new BICell(oCell, _oParentBICellSet);
        }

        /// <summary>
        /// Returns the number of cell in the collection.
        /// </summary>
        public override int Count
        {
            get { return base.Count; }
        }

        #region OVERRIDES

        protected override int ReadAllData(bool bCountOnly)
        {
            return Count;
        }

        #endregion
    }
}
