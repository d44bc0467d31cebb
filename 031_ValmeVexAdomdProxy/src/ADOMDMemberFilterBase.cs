/*
 * Holds the settings of one member filter: a property name, a value and a match type, plus the
 * public filter wrapper it belongs to. No provider object is wrapped, so ADOMDObject is null. Any
 * provider-side filter object goes in the separate ADOMDMemberFilterObject, which only derived
 * classes can set.
 */
namespace ValmeVex.AdomdProxy
{
    internal class ADOMDMemberFilterBase : ADOMDBase
    {
        #region private members

        private BIMemberFilter _oBIMemberFilter;
        private object _oMemberFilter;
        private string _strPropertyName;
        private string _strPropertyValue;
        private Microsoft.AnalysisServices.AdomdClient.MemberFilterType _eMemberFilterType;

        #endregion

        #region public properties

        public object ADOMDMemberFilterObject
        {
            get
            {
                return _oMemberFilter;
            }
            protected set
            {
                _oMemberFilter = value;
            }
        }

        public string PropertyName
        {
            get
            {
                return _strPropertyName;
            }
            protected set
            {
                _strPropertyName = value;
            }
        }

        public string PropertyValue
        {
            get
            {
                return _strPropertyValue;
            }
            protected set
            {
                _strPropertyValue = value;
            }
        }

        #endregion
        #region internal properties

        /// <summary>
        /// Unlike the other values, this setter is internal, so any code in the assembly can change
        /// the match type after construction.
        /// </summary>
        internal Microsoft.AnalysisServices.AdomdClient.MemberFilterType FilterType
        {
            get
            {
                return _eMemberFilterType;
            }
            set
            {
                _eMemberFilterType = value;
            }
        }

        #endregion

        #region ctors

        /// <summary>
        /// The three-argument form chains to the full constructor with BeginsWith as the match
        /// type, then assigns the same name and value again. For example, ("Name", "Ca") gives
        /// PropertyName "Name", PropertyValue "Ca" and FilterType BeginsWith.
        /// </summary>
        internal ADOMDMemberFilterBase(BIMemberFilter oBIMemberFilter, string strPropertyName, string strPropertyValue)
            : this(oBIMemberFilter, strPropertyName, Microsoft.AnalysisServices.AdomdClient.MemberFilterType.BeginsWith, strPropertyValue)
        {
            this._strPropertyName = strPropertyName;
            this._strPropertyValue = strPropertyValue;
        }

        internal ADOMDMemberFilterBase(BIMemberFilter oBIMemberFilter, string strPropertyName,
            Microsoft.AnalysisServices.AdomdClient.MemberFilterType eMemberFilterType, string strPropertyValue)
            : base(null)
        {
            this._oBIMemberFilter = oBIMemberFilter;
            this.PropertyValue = strPropertyValue;
            this.PropertyName = strPropertyName;
            this.FilterType = eMemberFilterType;
        }
        #endregion
    }//end of class
}//end of namespace

//end of file
