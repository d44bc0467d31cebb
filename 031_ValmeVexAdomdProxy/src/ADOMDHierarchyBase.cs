/*
 * Common state for one hierarchy: the public hierarchy wrapper, its parent dimension, the level
 * collection and four descriptive strings. Derived back-end proxies fill Name, Caption,
 * Description and UniqueName in their PopulateADOMDProperties overrides, after calling this
 * class's empty version. They may also create the level collection through the protected
 * BILevelCollectionObject setter.
 */
using System;
using Microsoft.AnalysisServices;

namespace ValmeVex.AdomdProxy
{
    internal class ADOMDHierarchyBase : ADOMDBase
    {
        private BIHierarchy _oBIHierarchy;
        private BILevelCollection _oBILevelCollection;
        private BIDimension _oParentBIDimension;
        private string _strName;
        private string _strCaption;
        private string _strDescription;
        private string _strUniqueName;

        protected BIHierarchy BIHierarchyObject
        {
            get
            {
                return _oBIHierarchy;
            }
        }

        internal BIDimension ParentBIDimensionObject
        {
            get
            {
                return _oParentBIDimension;
            }
        }
        /// <summary>
        /// Returns the stored collection unchanged. It stays null unless a derived class assigns
        /// BILevelCollectionObject, which the derived Levels overrides do on their first read.
        /// </summary>
        internal virtual BILevelCollection Levels
        {
            get
            {
                return _oBILevelCollection;
            }
        }

        protected BILevelCollection BILevelCollectionObject
        {
            get
            {
                return _oBILevelCollection;
            }
            set
            {
                _oBILevelCollection = value;
            }
        }

        public string Name
        {
            get
            {
                return _strName;
            }
            protected set
            {
                _strName = value;
            }
        }
        public string Caption
        {
            get
            {
                return _strCaption;
            }
            protected set
            {
                _strCaption = value;
            }
        }
        /// <summary>
        /// Unlike the other names, this setter is public, so any caller can overwrite the value
        /// filled during population.
        /// </summary>
        public string Description
        {
            get
            {
                return _strDescription;
            }
            set
            {
                _strDescription = value;
            }
        }

        public string UniqueName
        {
            get
            {
                return _strUniqueName;
            }
            protected set
            {
                _strUniqueName = value;
            }
        }

        /// <summary>
        /// Returns the same object as ParentBIDimensionObject under a second name.
        /// </summary>
        internal BIDimension ParentDimension
        {
            get
            {
                return ParentBIDimensionObject;
            }
        }


        internal ADOMDHierarchyBase(BIHierarchy oBIHierarchy, Object oADOMDHierarchy, BIDimension oParentBIDimension)
            : base(oADOMDHierarchy)
        {
            _oBIHierarchy = oBIHierarchy;
            _oParentBIDimension = oParentBIDimension;
        }

        /// <summary>
        /// Only forwards to the empty ADOMDBase hook. The back-end proxies call this first and then
        /// copy their own values.
        /// </summary>
        internal override void PopulateADOMDProperties()
        {
            base.PopulateADOMDProperties();
        }

    }//end of class
}//end of namespace

//end of file
