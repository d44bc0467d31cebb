/*
 * Fills the cell-set wrapper from an AdomdClient CellSet. When properties are populated, it wraps
 * the axes, the filter axis and the cells into BI objects that all point back to the same parent
 * BICellSet.
 */
namespace ValmeVex.AdomdProxy
{
    /// <summary>
    /// Implements the AdomdClientV9CellSetProxy class.
    /// </summary>
    internal class AdomdClientV9CellSetProxy : ADOMDCellSetBase
    {
        private Microsoft.AnalysisServices.AdomdClient.CellSet AdomdClientCellSet
        {
            get { return (Microsoft.AnalysisServices.AdomdClient.CellSet)ADOMDObject; }
        }

        internal AdomdClientV9CellSetProxy(BICellSet oBICellSet, object oADOMDCellSet, BIConnection oBIConnection, BICubeDef oBICubeDef)
            : base(oBICellSet, oADOMDCellSet, oBIConnection, oBICubeDef) { }


        #region OVERRIDES: Virtual Methods In Base Classes

        internal override void PopulateADOMDProperties()
        {
            base.PopulateADOMDProperties();

            Axes = new BIAxisCollection(AdomdClientCellSet.Axes, BICellSetObject);

            // FilterAxis stays null when the cell set has none.
            if (null != AdomdClientCellSet.FilterAxis)
            {
                FilterAxis = new BIAxis(AdomdClientCellSet.FilterAxis, BICellSetObject);
            }

            Cells = new BICellCollection(AdomdClientCellSet.Cells, BICellSetObject);
        }

        #endregion
    }
}
