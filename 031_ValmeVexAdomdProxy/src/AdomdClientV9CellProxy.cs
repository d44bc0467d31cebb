namespace ValmeVex.AdomdProxy
{
    using Microsoft.AnalysisServices.AdomdClient;
    using ADO = ADODB;

    /// <summary>
    /// Class that wraps an ADO cell object.
    /// </summary>
    internal class AdomdClientV9CellProxy : ADOMDCellBase
    {
        #region Private Properties
        /// <summary>
        /// This is a convenience property for casting the ADO MD.Net 
        /// Cell object into the appropriate format.
        /// </summary>
        private Microsoft.AnalysisServices.AdomdClient.Cell AdomdClientCell
        {
            get
            {
                // Valid only for the ADOMD.NET provider; the cast throws for an ADO MD cell.
                return (Microsoft.AnalysisServices.AdomdClient.Cell)this.ADOMDObject;
            }
        }
        #endregion Private Properties

        #region Public Properties
        /// <summary>
        /// Returns Cell Properties Collection.
        /// </summary>
        public override BICellPropertyCollection CellProperties
        {
            get
            {
                // Wrapped lazily, once, around the ADOMD.NET cell's own property collection.
                if (null == base.CellProperties)
                {
                    base.CellProperties = new BICellPropertyCollection(this.AdomdClientCell.CellProperties, this.BICellObject);
                }

                return base.CellProperties;
            }
        }
        #endregion Public Properties

        #region Constructor / Destructor
        /// <summary>
        /// Constructs a BICell that enwraps an instance of an 
        /// ADO MD.Net 9 Cell object.
        /// </summary>
        /// <param name="oADOMDCell">
        /// ADO Cell object.
        /// </param>
        /// <param name="oParentBICellSet">
        /// Parent BICellSet object.
        /// </param>
        internal AdomdClientV9CellProxy(BICell oBICell, object oADOMDCell, BICellSet oParentBICellSet)
            : base(oBICell, oADOMDCell, oParentBICellSet)
        {
        }
        #endregion Constructor / Destructor

        #region Internal Methods
        internal override void PopulateADOMDProperties()
        {
            base.PopulateADOMDProperties();
            // FormattedValue and Value are copied eagerly when the cell is populated, unlike
            // CellProperties.
            this.FormattedValue = this.AdomdClientCell.FormattedValue;
            this.Value = this.AdomdClientCell.Value;
        }
        #endregion Internal Methods
    }
}
