namespace ValmeVex.AdomdProxy
{
    using Microsoft.AnalysisServices.AdomdClient;
    using ADO = ADODB;

    /// <summary>
    /// Base class for BICell proxy ADOMD/ADOMD.Net 9.
    /// </summary>
    internal class ADOMDCellBase : ADOMDBase
    {
        #region Private Members
        /// <summary>
        /// Parent BICellSet object.
        /// </summary>
        private BICellSet _oParentBICellSet;

        /// <summary>
        /// BICell (self) object.
        /// </summary>
        private BICell _oBICell;

        /// <summary>
        /// Member for CellProperties collection
        /// </summary>
        private BICellPropertyCollection _oBICellPropertyCollection;
        #endregion Private Members

        #region Internal Properties
        /// <summary>
        /// Returns parent BICellSet object.
        /// </summary>
        internal BICellSet ParentBICellSetObject
        {
            get
            {
                // The owning cell set, kept so a cell can be traced back to the query that
                // produced it.
                return this._oParentBICellSet;
            }
        }

        /// <summary>
        /// Returns BICell object.
        /// </summary>
        protected BICell BICellObject
        {
            get
            {
                return this._oBICell;
            }
        }
        #endregion Internal Properties

        #region Public Properties
        /// <summary>
        /// Private backing field for 'FormattedValue'.
        /// </summary>
        private string _strFormattedVale;

        /// <summary>
        /// Returns formatted vale of an intersection - sum of sales in Oz for 2001.
        /// </summary>
        public string FormattedValue
        {
            get
            {
                // Null until PopulateADOMDProperties runs in a subclass.
                return this._strFormattedVale;
            }

            protected set
            {
                this._strFormattedVale = value;
            }
        }

        /// <summary>
        /// Private backing field for 'Value'.
        /// </summary>
        private object _oValue;

        /// <summary>
        /// Returns value of item - e.g. 12561.1234
        /// </summary>
        public object Value
        {
            get
            {
                return this._oValue;
            }

            protected set
            {
                this._oValue = value;
            }
        }

        /// <summary>
        /// Returns Cell Properties Collection.
        /// </summary>
        public virtual BICellPropertyCollection CellProperties
        {
            get
            {
                // The base returns whatever a subclass stored; it never loads the collection
                // itself.
                return this._oBICellPropertyCollection;
            }

            protected set
            {
                this._oBICellPropertyCollection = value;
            }
        }
        #endregion Public Properties

        #region Constructor / Destructor
        /// <summary>
        /// Constructs an ADOMDCellBase that wraps an ADO Cell object.
        /// </summary>
        /// <param name="oADOMDCell">
        /// ADO Cell object.
        /// </param>
        /// <param name="oParentBICellSet">
        /// Parent BICellSet object.
        /// </param>
        internal ADOMDCellBase(BICell oBICell, object oADOMDCell, BICellSet oParentBICellSet)
            : base(oADOMDCell)
        {
            this._oParentBICellSet = oParentBICellSet;
            // The BICell back reference is passed to child collections as their parent.
            this._oBICell = oBICell;
        }
        #endregion Constructor / Destructor

        #region Internal Methods
        internal override void PopulateADOMDProperties()
        {
            base.PopulateADOMDProperties();
        }
        #endregion Internal Methods
    }
}
