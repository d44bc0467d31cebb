/*
 * Adapts an ADO MD cell for the ADOMDDBV8 path. Its value and formatted value are copied into the
 * base when properties are populated, and its cell properties are wrapped only when first
 * requested.
 */
using MSADOMD = Microsoft.AnalysisServices.AdomdClient;

namespace ValmeVex.AdomdProxy
{
    /// <summary>
    ///   Summary description for ADOMDCellProxy.
    /// </summary>
    internal class ADOMDCellProxy : ADOMDCellBase
    {
        #region PRIVATE_METHODS

        private ADOMD.Cell ADOMDCell { get { return (ADOMD.Cell)this.ADOMDObject; } }

        #endregion

        #region PROTECTED_INTERFACE

        #region PUBLIC_OVERRIDES

        /// <summary>
        /// The collection is built from the COM cell's Properties on the first read and cached in
        /// the base, so later reads reuse it.
        /// </summary>
        public override BICellPropertyCollection CellProperties
        {
            get
            {
                if (base.CellProperties == null)
                {
                    this.CellProperties = new BICellPropertyCollection(this.ADOMDCell.Properties, this.BICellObject);
                }

                return base.CellProperties;
            }
        }

        #endregion

        #endregion

        #region CREATORS

        internal ADOMDCellProxy(BICell oBICell, object oADOMDCell, BICellSet oParentBICellSet) : base(oBICell, oADOMDCell, oParentBICellSet) { }

        #endregion

        internal override void PopulateADOMDProperties()
        {
            base.PopulateADOMDProperties();
            // Value is copied before FormattedValue, and both come from the same COM cell.
            this.Value = this.ADOMDCell.Value;
            this.FormattedValue = this.ADOMDCell.FormattedValue;
        }
    }
}
