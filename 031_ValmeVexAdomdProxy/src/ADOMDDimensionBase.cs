namespace ValmeVex.AdomdProxy
{
    using Microsoft.AnalysisServices.AdomdClient;
    using System;

    /// <summary>
    /// Base clas for ADOMDDimension
    /// </summary>
    internal class ADOMDDimensionBase : ADOMDBase
    {
        #region Protected Members
        /// <summary>
        /// Parent BIDimension object
        /// </summary>
        private BIDimension _oBIDimension;
        #endregion Protected Members

        #region Protected Properties
        /// <summary>
        /// Returns BIDimension object
        /// </summary>
        protected BIDimension BIDimensionObject
        {
            get
            {
                return this._oBIDimension;
            }
        }
        #endregion Protected Properties

        #region Internal Members
        /// <summary>
        /// Member to contain collection of BIHierarchy objects
        /// </summary>
        private BIHierarchyCollection _oBIHierarchyCollection;

        /// <summary>
        /// Member to contain collection of Attribute BIHierarchy objects
        /// </summary>
        private BIHierarchyCollection _oBIAttributeHierarchies;

        /// <summary>
        /// Parent BICubeDef object
        /// </summary>
        private BICubeDef _oParentBICubeDef;
        #endregion Internal Members

        #region Internal Properties
        /// <summary>
        /// Returns parent BICubeDef object
        /// </summary>
        internal BICubeDef ParentBICubeDefObject
        {
            get
            {
                return this._oParentBICubeDef;
            }
        }

        /// <summary>
        /// Returns collection of normal BIHierarchy objects
        /// </summary>
        internal virtual BIHierarchyCollection Hierarchies
        {
            get
            {
                // Created on first access with a null source; filling it is left to
                // BIHierarchyCollection.
                if (null == this._oBIHierarchyCollection)
                {
                    this._oBIHierarchyCollection = new BIHierarchyCollection(null, BIDimensionObject);
                }

                return this._oBIHierarchyCollection;
            }
        }

        /// <summary>
        /// Returns collection of attribute BIHierarchy objects
        /// </summary>
        internal virtual BIHierarchyCollection AttributeHierarchies
        {
            get
            {
                // Nothing in this class assigns the attribute collection, so this returns null
                // unless a subclass sets it.
                return this._oBIAttributeHierarchies;
            }
        }
        #endregion Internal Properties

        #region Public Poperties
        /// <summary>
        /// Private backing field for Name
        /// </summary>
        private string _strName;

        /// <summary>
        /// dimension name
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
        /// Private backing field for Caption
        /// </summary>
        private string _strCaption;

        /// <summary>
        /// dimension caption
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
        /// Private backing field for Description
        /// </summary>
        private string _strDescription;

        /// <summary>
        /// dimension description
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

        /// <summary>
        /// Private backing field for UniqueName
        /// </summary>
        private string _strUniqueName;

        /// <summary>
        /// dimension unique name
        /// </summary>
        public string UniqueName
        {
            get
            {
                return this._strUniqueName;
            }

            protected set
            {
                this._strUniqueName = value;
            }
        }
        #endregion Public Poperties

        #region Constructor / Destructor
        /// <summary>
        /// Constructs a ADOMDDimensionBase that wraps an instance of
        /// a ADO MD.Net Dimension object.
        /// </summary>
        /// <param name="oBIDimension">
        /// Parent BIDimension object.
        /// </param>
        /// <param name="oADOMDDimension">
        /// ADO Dimension object to wrap.
        /// </param>
        /// <param name="oParentBICubeDef">
        /// Parent BICubeDef object
        /// </param>
        internal ADOMDDimensionBase(BIDimension oBIDimension, object oADOMDDimension, BICubeDef oParentBICubeDef)
            : base(oADOMDDimension)
        {
            // The owning wrapper and cube are kept so that child collections can be given their
            // parents.
            this._oBIDimension = oBIDimension;
            this._oParentBICubeDef = oParentBICubeDef;
        }
        #endregion Constructor / Destructor

        #region Internal Methods
        /// <summary>
        /// Adds nothing to the base population; subclasses fill Name, Caption, Description and
        /// UniqueName.
        /// </summary>
        internal override void PopulateADOMDProperties()
        {
            base.PopulateADOMDProperties();
        }
        #endregion Internal Methods
    }
}
