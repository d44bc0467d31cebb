namespace ValmeVex.AdomdProxy
{
    /// <summary>
    /// Class wraps an ADO MD.Net LevelProperty.
    /// </summary>
    internal class ADOMDLevelPropertyBase : ADOMDBase
    {
        #region Private_Members
        /// <summary>
        /// Private member for parent BILevel object.
        /// </summary>
        private BILevel _oParentBILevel;

        /// <summary>
        /// Back reference to original BILevelProperty.
        /// </summary>
        private BILevelProperty _oBILevelProperty;

        /// <summary>
        /// Private member for Name.
        /// </summary>
        private string _strName;

        /// <summary>
        /// Private member for Caption.
        /// </summary>
        private string _strCaption;

        /// <summary>
        /// Private member for Description.
        /// </summary>
        private string _strDescription;
        #endregion Private_Members

        #region Protected_Properties
        /// <summary>
        /// Returns original BILevelProperty
        /// </summary>
        protected BILevelProperty BILevelPropertyObject
        {
            get
            {
                return this._oBILevelProperty;
            }
        }
        #endregion Protected_Properties

        #region Internal_Properties
        /// <summary>
        /// Returns parent BILevel object.
        /// </summary>
        internal BILevel ParentBILevelObject
        {
            get
            {
                return this._oParentBILevel;
            }
        }
        #endregion Internal_Properties

        #region Public_Properties
        /// <summary>
        /// Returns PropertyName.
        /// </summary>
        public string Name
        {
            get
            {
                return this._strName;
            }

            protected set
            {
                this._strName = value;
            }
        }

        /// <summary>
        /// Returns Unique name of property.
        /// </summary>
        internal string UniqueName
        {
            get
            {
                // For example, level "[Time].[Month]" and name "Caption" give
                // "[Time].[Month].[Caption]". A null Name gives "[Time].[Month].[]".
                return this._oParentBILevel.UniqueName + ".[" + this.Name + "]";
            }
        }

        /// <summary>
        /// Returns Caption of property.
        /// </summary>
        public string Caption
        {
            get
            {
                return this._strCaption;
            }

            protected set
            {
                this._strCaption = value;
            }
        }

        /// <summary>
        /// Returns Description of property.
        /// </summary>
        public string Description
        {
            get
            {
                return this._strDescription;
            }

            protected set
            {
                this._strDescription = value;
            }
        }
        #endregion Public_Properties

        #region Constructor_and_Destructor
        /// <summary>
        /// Constructs a BILevelPropertyBase that wraps an instance of ADO MD.Net LevelProperty object.
        /// </summary>
        /// <param name="oADOMDLevelProperty">
        /// ADO MD.Net LevelProperty object that needs to be wrapped.
        /// </param>
        /// <param name="oParentBILevel">
        /// Stores parent BILevel object.
        /// </param>
        internal ADOMDLevelPropertyBase(BILevelProperty oBILevelProperty, object oADOMDLevelProperty, BILevel oParentBILevel)
            : base(oADOMDLevelProperty)
        {
            this._oParentBILevel = oParentBILevel;
            // The back reference is kept so subclasses can pass the wrapper as a parent.
            this._oBILevelProperty = oBILevelProperty;
        }
        #endregion Constructor_and_Destructor

        #region Internal_Methods
        internal override void PopulateADOMDProperties()
        {
            base.PopulateADOMDProperties();
        }
        #endregion Internal_Methods
    }
}
