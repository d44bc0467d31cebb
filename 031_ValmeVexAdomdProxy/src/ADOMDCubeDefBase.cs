namespace ValmeVex.AdomdProxy
{
    using Microsoft.AnalysisServices.AdomdClient;
    using ADO = ADODB;

    /// <summary>
    /// Class which wraps an ADO CubeDef object.
    /// </summary>
    internal class ADOMDCubeDefBase : ADOMDBase
    {
        #region Private_Members
        /// <summary>
        /// Backing field for the BICubeDef object.
        /// </summary>
        private BICubeDef _oBICubeDef;

        /// <summary>
        /// Storage for BIDimensionCollection.
        /// </summary>
        private BIDimensionCollection _oBIDimensionCollection;

        /// <summary>
        /// Stores BIPropertyCollection object.
        /// </summary>
        private BIPropertyCollection _oBIPropertyCollection;

        /// <summary>
        /// Stores BIConnection object.
        /// </summary>
        private BIConnection _oBIConnection;

        /// <summary>
        /// Private backing field for the Name.
        /// </summary>
        private string _strName;

        /// <summary>
        /// Private backing field for the Caption.
        /// </summary>
        private string _strCaption;

        /// <summary>
        /// Private backing field for the Description.
        /// </summary>
        private string _strDescription;
        #endregion Private_Members
        
        #region Protected_Properties
        /// <summary>
        /// Reference for parent BICubeDef.
        /// </summary>
        protected BICubeDef BICubeDefObject
        {
            get
            {
                return this._oBICubeDef;
            }
        }
        #endregion Protected_Properties

        #region Internal_Properties
        /// <summary>
        /// Property that returns the parent BIConnection object.
        /// </summary>
        internal BIConnection BIConnectionObject
        {
            get
            {
                return this._oBIConnection;
            }
        }
        #endregion

        #region Public_Properties
        /// <summary>
        /// Returns Name name.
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
        /// Returns Caption.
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
        /// Returns Description.
        /// </summary>
        public string Description
        {
            get
            {
                return this._strDescription;
            }

            set
            {
                this._strDescription = value;
            }
        }

        public virtual BIDimensionCollection Dimensions
        {
            get
            {
                if (null == this._oBIDimensionCollection)
                {
                    // Created lazily with a null source; filling it is left to
                    // BIDimensionCollection.
                    this._oBIDimensionCollection = new BIDimensionCollection(null, this.BICubeDefObject);
                }
 
                return this._oBIDimensionCollection;
            }
        }

        public virtual BIPropertyCollection Properties
        {
            get
            {
                // Null until a subclass or caller assigns it.
                return this._oBIPropertyCollection;
            }

            set
            {
                this._oBIPropertyCollection = value;
            }
        }
        #endregion Public_Properties

        #region Constructor_and_Destructor
        /// <summary>
        /// Constructs a BICubeDef that wraps an instance of a
        /// ADO CubeDef object.
        /// </summary>
        /// <param name="oADOMDCubeDef">
        /// Base object to create BICubeDef with.
        /// </param>
        /// <param name="oBIConnection">
        /// Instance of the parent BIConnection object.
        /// </param>
        internal ADOMDCubeDefBase(BICubeDef oBICubeDef, object oADOMDCubeDef, BIConnection oBIConnection)
            : base(oADOMDCubeDef)
        {
            this._oBICubeDef = oBICubeDef;
            this._oBIConnection = oBIConnection;
        }
        #endregion Constructor_and_Destructor

        #region Internal_Methods
        internal virtual object GetSchemaObject(SchemaObjectType eSchemaObjectType, string strUniqueName)
        {
            // The base returns null for every request; provider proxies override this to perform
            // the lookup.
            return null;
        }

        internal override void PopulateADOMDProperties()
        {
            base.PopulateADOMDProperties();
        }
        #endregion Internal_Methods
    }
}
