namespace ValmeVex.AdomdProxy
{
    using Microsoft.AnalysisServices.AdomdClient;

    /// <summary>
    /// Base class for wrapping an ADO Position object.
    /// </summary>
    internal class ADOMDPositionBase : ADOMDBase
    {
        #region Private Members
        /// <summary>
        /// The axis object for this position object.
        /// </summary>
        private BIAxis _oParentBIAxis;

        /// <summary>
        /// Back reference to original BIPosition.
        /// </summary>
        private BIPosition _oBIPosition;

        /// <summary>
        /// Private member for Members collection.
        /// </summary>
        private BIMemberCollection _oBIMemberCollection;
        #endregion Private Members

        #region Protected Properties
        /// <summary>
        /// Returns BIPosition object.
        /// </summary>
        protected BIPosition BIPositionObject
        {
            get
            {
                return this._oBIPosition;
            }
        }
        #endregion Protected Properties

        #region Internal Properties
        /// <summary>
        /// Returns parent BIAxis object.
        /// </summary>
        internal BIAxis ParentBIAxisObject
        {
            get
            {
                return this._oParentBIAxis;
            }
        }
        #endregion Internal Properties

        #region Public Properties
        /// <summary>
        /// Public Member that contains the BIMember collection.
        /// </summary>
        public virtual BIMemberCollection Members
        {
            get
            {
                // Populated by the subclass; null until PopulateADOMDProperties runs.
                return this._oBIMemberCollection;
            }

            protected set
            {
                this._oBIMemberCollection = value;
            }
        }

        /// <summary>
        /// Private backing field for 'Ordinal'.
        /// </summary>
        private int _iOrdinal;

        /// <summary>
        /// Returns the ordinal position of the position object within the
        /// Axis - starting at 0.  The 0 position is the top left of the cell set.
        /// </summary>
        public int Ordinal
        {
            get
            {
                return this._iOrdinal;
            }

            protected set
            {
                this._iOrdinal = value;
            }
        }
        #endregion Public Properties

        #region Constructor / Destructor
        /// <summary>
        /// Constructs a ADOMDPositionBase that wraps an instance of a
        /// ADO MD Position object.
        /// </summary>
        /// <param name="oBIPositon">
        /// The parent BIPosition object.
        /// </param>
        /// <param name="oADOMDPosition">
        /// The ADO position object to wrap.
        /// </param>
        /// <param name="oParentAxis">
        /// The parent BIAxis object.
        /// </param>
        internal ADOMDPositionBase(BIPosition oBIPositon, object oADOMDPosition, BIAxis oParentAxis)
            : base(oADOMDPosition)
        {
            this._oParentBIAxis = oParentAxis;
            // The BIPosition back reference becomes the parent of the member collection.
            this._oBIPosition = oBIPositon;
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
