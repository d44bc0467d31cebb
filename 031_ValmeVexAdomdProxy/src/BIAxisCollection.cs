/*
 * Builds the list of BIAxis wrappers for a cell set in one pass in the constructor. For ADOMDDBV8
 * it indexes the COM Axes collection and releases each COM axis and then the collection itself;
 * for AdomdClientV9 and Mondrian it enumerates the AxisCollection. The collection is marked fully
 * loaded, so later reads of data never have to fetch more.
 */
using MSADOMD = Microsoft.AnalysisServices.AdomdClient;
using ValmeVex.Utility;

namespace ValmeVex.AdomdProxy
{
    /// <summary>
    ///   Summary description for BIAxisCollection.
    /// </summary>
    public class BIAxisCollection : BICollectionBase<BIAxis>
    {
        #region PUBLIC_INTERFACE

        #region PUBLIC_INDEXERS
    
        public BIAxis this[int index]
        {
            get { return this.IndexedCollection[index]; }
        }
        
        #endregion

        #endregion

        #region CREATORS

        internal BIAxisCollection(object oADOMDAxisCollection, BICellSet oParentBICellSet)
        {
            this.AdomdType = oParentBICellSet.AdomdType;
            if (AdomdTypeEnum.ADOMDDBV8 == this.AdomdType)
            {
                ADOMD.Axis oADOMDAxis = null;
                // Count is read from the COM collection on every loop pass, and each axis is
                // released right after its wrapper is built.
                for (int i = 0; i < ((ADOMD.Axes)oADOMDAxisCollection).Count; i++)
                {
                    oADOMDAxis = ((ADOMD.Axes)oADOMDAxisCollection)[i];
                    this.IndexedCollection.Add(new BIAxis(oADOMDAxis, oParentBICellSet));
                    InteropServicesHelper.ReleaseComObject(oADOMDAxis);
                }
                InteropServicesHelper.ReleaseComObject(oADOMDAxisCollection);
            }
            else
                if (this.AdomdType == AdomdTypeEnum.AdomdClientV9 || this.AdomdType == AdomdTypeEnum.Mondrian)
                {
                    foreach (MSADOMD.Axis oADOMDAxis in (MSADOMD.AxisCollection)oADOMDAxisCollection)
                    {
                        this.IndexedCollection.Add(new BIAxis(oADOMDAxis, oParentBICellSet));
                    }
                }
            // This is set even when the access type matched neither branch, which leaves the
            // collection empty but marked loaded.
            this.AllDataLoaded = true;
        }

        #endregion

        #region PROTECTED_INTERFACE

        #region PROTECTED_OVERRIDES

        /// <summary>
        /// Because the constructor always sets AllDataLoaded, this normally returns Count at once;
        /// the base path runs only if that flag was cleared elsewhere.
        /// </summary>
        protected override int ReadAllData(bool bCountOnly)
        {
            if (this.AllDataLoaded)
            {
                return this.Count;
            }
            else
            {
                base.ReadAllData(bCountOnly);

                int iCount = this.IndexedCollection.Count;

                return iCount;
            }
        }

        #endregion

        #endregion
    }
}
