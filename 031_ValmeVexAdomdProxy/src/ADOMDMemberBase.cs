/*
 * Common state for one member: the public member wrapper, the object it was reached from (a level
 * or a position, typed as BIMemberParent), and the descriptive values that derived proxies copy in
 * during PopulateADOMDProperties. This class supplies virtual hooks for member properties, the
 * parent level, the parent member, children and fetching all properties; each hook does nothing or
 * returns null here. ParentLevel caches whatever GetParentLevel returns, so a back end resolves
 * the level at most once when the result is non-null.
 */
using System;
using Microsoft.AnalysisServices;

namespace ValmeVex.AdomdProxy
{
    internal class ADOMDMemberBase : ADOMDBase
    {
        #region private members

        private BIMember _oBIMember;
        private BIMemberPropertyCollection _oBIMemberPropertyCollection;
        private BIMemberParent _oBIMemberParent;
        private string _strName;
        private string _strDescription;
        private string _strUniqueName;
        /// <summary>
        /// Starts as null. Unlike the other fields it has no usable default value; see the Type
        /// getter.
        /// </summary>
        private Microsoft.AnalysisServices.AdomdClient.MemberTypeEnum? _eMemberType = null;
        private int _iLevelDepth;
        private string _strLevelName;
        private string _strCaption;
        private long _lChildCount;
        private BILevel _oParentLevel;

        #endregion

        #region internal properties

        internal BIMemberParent BIMemberParentObject
        {
            get
            {
                return _oBIMemberParent;
            }
        }

        #endregion

        #region protected properties

        protected BIMember BIMemberObject
        {
            get
            {
                return _oBIMember;
            }
        }

        #endregion

        #region public properites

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

        public int LevelDepth
        {
            get
            {
                return _iLevelDepth;
            }
            protected set
            {
                _iLevelDepth = value;
            }
        }

        /// <summary>
        /// Reading Type while the field is still null throws InvalidOperationException from
        /// Nullable.Value. This happens whenever a derived proxy did not assign the type during
        /// population.
        /// </summary>
        public Microsoft.AnalysisServices.AdomdClient.MemberTypeEnum Type
        {
            get
            {
                return _eMemberType.Value;
            }
            protected set
            {
                _eMemberType = value;
            }
        }

        public string LevelName
        {
            get
            {
                return _strLevelName;
            }
            protected set
            {
                _strLevelName = value;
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

        public long ChildCount
        {
            get
            {
                return _lChildCount;
            }
            protected set
            {
                _lChildCount = value;
            }
        }

        /// <summary>
        /// Returns the stored collection. It stays null unless a derived class assigns
        /// BIMemberPropertyCollectionObject, which the ADOMD.NET proxy does lazily.
        /// </summary>
        internal virtual BIMemberPropertyCollection MemberProperties
        {
            get
            {
                return _oBIMemberPropertyCollection;
            }
        }

        protected BIMemberPropertyCollection BIMemberPropertyCollectionObject
        {
            get
            {
                return _oBIMemberPropertyCollection;
            }
            set
            {
                _oBIMemberPropertyCollection = value;
            }
        }

        /// <summary>
        /// Resolved through GetParentLevel on the first read and then cached. A null result is not
        /// cached, so each later read calls GetParentLevel again.
        /// </summary>
        public virtual BILevel ParentLevel
        {
            get
            {
                if (_oParentLevel == null)
                {
                    _oParentLevel = GetParentLevel();
                }
                return _oParentLevel;
            }
        }

        /// <summary>
        /// Returns null in this class; derived proxies override it.
        /// </summary>
        internal virtual BIMember Parent
        {
            get
            {
                return null;
            }
        }

        #endregion

        #region ctors

        internal ADOMDMemberBase(BIMember oBIMember, object oADOMDMember, BIMemberParent oBIMemberParent)
            : base(oADOMDMember)
        {
            this._oBIMemberParent = oBIMemberParent;
            this._oBIMember = oBIMember;
        }

        #endregion

        #region methods

        /// <summary>
        /// Does nothing in this class. BIMember.FetchAllProperties forwards here.
        /// </summary>
        internal virtual void FetchAllProperties()
        { }

        #endregion

        #region internal methods

        internal override void PopulateADOMDProperties()
        {
            base.PopulateADOMDProperties();
        }

        /// <summary>
        /// Returns null in this class, so callers of BIMember.GetChildren get no collection from a
        /// back end without an override.
        /// </summary>
        internal virtual BIMemberCollection GetChildren(long lStart, long lCount)
        {
            return null;
        }

        #endregion

        #region protected methods

        /// <summary>
        /// The base resolution finds no level. Overrides decide how to locate the level from
        /// BIMemberParentObject.
        /// </summary>
        protected virtual BILevel GetParentLevel()
        {
            return null;
        }

        #endregion
    }//end of class
}//end of namespace

//end of file
