/*
 * Common state for one level: the public level wrapper, its parent hierarchy, and the level's
 * descriptive values, which derived proxies fill through protected setters during
 * PopulateADOMDProperties. LevelProperties is created lazily in this class, while Properties is
 * left for derived classes to assign. Members are read through two virtual GetMembers overloads
 * that return null here. A back end that does not override them therefore yields no collection at
 * all, not an empty one.
 */
using System;
using Microsoft.AnalysisServices;

namespace ValmeVex.AdomdProxy
{
    internal class ADOMDLevelBase : ADOMDBase
    {
        #region private members

        private BILevel _oBILevel;
        private BILevelPropertyCollection _oBILevelPropertyCollection;
        private BIHierarchy _oParentBIHierarchy;
        private BIPropertyCollection _oBIPropertyCollection;
        private string _strName;
        private string _strDescription;
        private string _strUniqueName;
        private string _strCaption;
        /// <summary>
        /// The number fields default to zero, and the level type to the enum's zero value, until a
        /// derived proxy assigns them.
        /// </summary>
        private int _iLevelNumber;
        private Microsoft.AnalysisServices.AdomdClient.LevelTypeEnum _eLevelType;
        private long _lMemberCount;

        #endregion

        #region protected properties

        protected BILevel BILevelObject
        {
            get
            {
                return _oBILevel;
            }
        }

        #endregion

        #region internal properties

        internal BIHierarchy ParentBIHierarchyObject
        {
            get
            {
                return _oParentBIHierarchy;
            }
        }

        #endregion

        #region public properties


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

        public string Description
        {
            get
            {
                return _strDescription;
            }
            protected set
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

        public int LevelNumber
        {
            get
            {
                return _iLevelNumber;
            }
            protected set
            {
                _iLevelNumber = value;
            }
        }

        public Microsoft.AnalysisServices.AdomdClient.LevelTypeEnum LevelType
        {
            get
            {
                return _eLevelType;
            }
            protected set
            {
                _eLevelType = value;
            }
        }

        /// <summary>
        /// Created on the first read and cached, so every reader shares one collection. Null is the
        /// first constructor argument and the public level wrapper is the owner. Derived classes
        /// may override this getter.
        /// </summary>
        internal virtual BILevelPropertyCollection LevelProperties
        {
            get
            {
                if (_oBILevelPropertyCollection == null)
                {
                    _oBILevelPropertyCollection = new BILevelPropertyCollection(null, BILevelObject);
                }
                return _oBILevelPropertyCollection;
            }
        }

        /// <summary>
        /// Stays null unless a derived proxy assigns it.
        /// </summary>
        public virtual BIPropertyCollection Properties
        {
            get
            {
                return _oBIPropertyCollection;
            }
            protected set
            {
                _oBIPropertyCollection = value;
            }
        }

        /// <summary>
        /// The level's member count (its cardinality), filled by each back end's proxy.
        /// </summary>
        public Int64 MemberCount
        {
            get
            {
                return _lMemberCount;
            }
            protected set
            {
                _lMemberCount = value;
            }
        }
        #endregion

        #region ctors

        /// <summary>
        /// The raw provider level goes to ADOMDBase and nothing is read yet. Population runs later,
        /// when BIProxyManagerBase stores the proxy.
        /// </summary>
        internal ADOMDLevelBase(BILevel oBILevel, Object oADOMDLevel, BIHierarchy oParentBIHierarchy)
            : base(oADOMDLevel)
        {
            this._oParentBIHierarchy = oParentBIHierarchy;
            this._oBILevel = oBILevel;
        }

        #endregion

        #region methods

        /// <summary>
        /// Both overloads return null here. BILevel.GetMembers passes its arguments through
        /// unchanged, so the overriding back end decides what the start, count, property names and
        /// filters mean.
        /// </summary>
        internal virtual BIMemberCollection GetMembers(long lStart, long lCount, string[] strProperties,
            params BIMemberFilter[] oFilters)
        {
            return null;
        }

        internal virtual BIMemberCollection GetMembers(long lStart, long lCount)
        {
            return null;
        }
        /// <summary>
        /// Adds nothing to the ADOMDBase hook. Derived proxies call it before copying their own
        /// values.
        /// </summary>
        internal override void PopulateADOMDProperties()
        {
            base.PopulateADOMDProperties();
        }
        #endregion
    }//end of class
}//end of namespace

//end of file
