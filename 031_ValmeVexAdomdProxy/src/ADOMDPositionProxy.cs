namespace ValmeVex.AdomdProxy
{
    using Microsoft.AnalysisServices.AdomdClient;

    /// <summary>
    /// Class that wraps the ADO position object, may have 
    /// to re-look at this as it does not have support yet
    /// for providers that return 'site' from ADO Position
    /// object.
    /// </summary>
    internal class ADOMDPositionProxy : ADOMDPositionBase
    {
        #region Private Properties
        /// <summary>
        /// This is a convenience property for casting the ADO Position
        /// object into the appropriate format.
        /// </summary>
        private ADOMD.Position ADOMDPosition
        {
            get
            {
                // Cast to the ADO MD Position COM type; used only with the ADO MD provider.
                return (ADOMD.Position)this.ADOMDObject;
            }
        }
        #endregion Private Properties

        #region Public Properties
        /// <summary>
        /// Public Member that contains the BIMember collection.
        /// </summary>
        public override BIMemberCollection Members
        {
            get
            {
                BIMemberCollection oBIMemberCollection = base.Members;
                return oBIMemberCollection;
            }
        }
        #endregion Public Properties

        #region Constructor / Destructor
        /// <summary>
        /// Constructs a ADOMDPosition that wraps an instance of a
        /// ADO Position object.
        /// </summary>
        /// <param name="oBIPosition">
        /// The BIPosition this item wraps from ADO Position object.
        /// </param>
        /// <param name="oADOMDPosition">
        /// The ADO Position object to wrap.
        /// </param>
        internal ADOMDPositionProxy(BIPosition oBIPosition, object oADOMDPosition, BIAxis oParentBIAxis)
            : base(oBIPosition, oADOMDPosition, oParentBIAxis)
        {
        }
        #endregion Constructor / Destructor

        #region Internal Methods
        /// <summary>
        /// Populates the standard properties from the ADOMD object instance.
        /// </summary>
        internal override void PopulateADOMDProperties()
        {
            base.PopulateADOMDProperties();
            // Members and Ordinal are taken eagerly from the ADO MD position when it is populated.
            base.Members = new BIMemberCollection(this.ADOMDPosition.Members, this.BIPositionObject);
            this.Ordinal = this.ADOMDPosition.Ordinal;
        }
        #endregion Internal Methods
    }
}
