namespace ValmeVex.AdomdProxy
{
    using System.Data.Common;

    using Microsoft.AnalysisServices.AdomdClient;
    using ADO = ADODB;

    /// <summary>
    /// Class representing a wrapper around an ADO MD.Net 
    /// Hierarchy instance details at level and dimension
    /// level, these details are the name, caption, unique name 
    /// and description.
    /// </summary>
    public class BIHierarchy : BIProxyManagerBase
    {
        #region Private Properties
        /// <summary>
        /// This is a convenience property for casting the ADOMD
        /// Hierarchy object into the appropriate format.
        /// </summary>
        private ADOMDHierarchyBase ADOMDHierarchyBaseObject
        {
            get
            {
                // Holds whichever provider proxy the constructor chose; every public property
                // below delegates to it.
                return (ADOMDHierarchyBase)this.ADOMDBaseObject;
            }
        }
        #endregion Private Properties

        #region Internal Properties
        /// <summary>
        /// Returns parent BIConnection object.
        /// </summary>
        internal BIConnection BIConnectionObject
        {
            get
            {
                // The connection is found through the parent dimension, not stored here.
                return this.ParentDimension.BIConnectionObject;
            }
        }
        #endregion Internal Properties

        #region Public Properties

        /// <summary>
        /// Returns hierarchy object.
        /// </summary>
        public object ADOMDHierarchyObject
        {
            get
            {
                return this.ADOMDHierarchyBaseObject.ADOMDObject;
            }
        }

        /// <summary>
        /// Returns collection of levels in hierarchy.
        /// </summary>
        public BILevelCollection Levels
        {
            get
            {
                return this.ADOMDHierarchyBaseObject.Levels;
            }
        }

        /// <summary>
        /// Returns name of hierarchy.
        /// </summary>
        public string Name
        {
            get
            {
                return this.ADOMDHierarchyBaseObject.Name;
            }
        }

        /// <summary>
        /// Returns caption of hierarchy.
        /// </summary>
        public string Caption
        {
            get
            {
                return this.ADOMDHierarchyBaseObject.Caption;
            }
        }

        /// <summary>
        /// Returns description of hierarchy.
        /// </summary>
        public string Description
        {
            get
            {
                return this.ADOMDHierarchyBaseObject.Description;
            }
        }

        /// <summary>
        /// Returns parent dimension of hierarchy.
        /// </summary>
        public BIDimension ParentDimension
        {
            get
            {
                return this.ADOMDHierarchyBaseObject.ParentDimension;
            }
        }

        /// <summary>
        /// Returns unique to hierarchy.
        /// </summary>
        public string UniqueName
        {
            get
            {
                return this.ADOMDHierarchyBaseObject.UniqueName;
            }
        }
        #endregion Public Properties

        #region Constructor / Destructor
        /// <summary>
        /// Constructs a BIHierarchy that enwraps an instance of 
        /// an ADO MD.Net Hierarchy object.
        /// </summary>
        /// <param name="oADOMDHierarchy">
        /// ADO Hierarchy object.
        /// </param>
        /// <param name="oParentBIDimension">
        /// Parent BIDimension object.
        /// </param>
        internal BIHierarchy(object oADOMDHierarchy, BIDimension oParentBIDimension)
        {
            // The provider type is inherited from the parent dimension, so a whole cube tree uses
            // one provider.
            this.AdomdType = oParentBIDimension.AdomdType;
            if (AdomdTypeEnum.ADOMDDBV8 == this.AdomdType)
            {
                // ADOMDDBV8 uses the ADO MD proxy; client V9 and Mondrian share the ADOMD.NET
                // proxy.
                this.ADOMDBaseObject = new ADOMDHierarchyProxy(this, oADOMDHierarchy, oParentBIDimension);
            }
            else if (AdomdTypeEnum.AdomdClientV9 == this.AdomdType
                || AdomdTypeEnum.Mondrian == this.AdomdType)
            {
                // Any other AdomdType leaves ADOMDBaseObject unset, and the property getters then
                // fail on a null proxy.
                this.ADOMDBaseObject = new AdomdClientV9HierarchyProxy(this, oADOMDHierarchy, oParentBIDimension);
            }
        }
        #endregion Constructor / Destructor
    }
}
