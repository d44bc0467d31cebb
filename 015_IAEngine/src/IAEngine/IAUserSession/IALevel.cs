/*
 * Represents one hierarchy level of a session and loads its members, properties and lookups from a
 * row of values and from the base member layer. Member-fetching methods create a fresh set first,
 * then pass a load delegate to a base call, and each delegate appends into the shared fields
 * _theMemberSet, _theTempMemberSet or sortTemp. For that reason, each field must be reset before
 * its base load starts. Calls that overlap on one instance write into the same fields.
 */
using System;

namespace IAEngine.IAUserSession
{
    [System.Runtime.InteropServices.ComVisible(true)]
    [System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)]
    public class IALevel : global::IAEngine.IARoot, global::IAEngine.IAUserSession.IIALevel
    {
     

        /// <summary>
        /// Level number, type and cardinality come from row entries 4, 5 and 8, and default to 0
        /// when the entry is DBNull.
        /// </summary>
        int _theLevelNumber;
        int _theLevelType;
        int _theLevelCardinality;
        string _theDimensionName;
        string _theHierarchyName;
        /// <summary>
        /// Filled by GetMembers and GetCalcMembersforMeasures. Each call assigns a new set, so a
        /// set returned earlier receives no later additions.
        /// </summary>
        global::IAEngine.IAUserSession.IAMemberSet _theMemberSet;
        /// <summary>
        /// Kept apart from _theMemberSet so that FindMembersByPropertyValue does not replace the
        /// set GetMembers filled.
        /// </summary>
        global::IAEngine.IAUserSession.IAMemberSet _theTempMemberSet;
        global::IAEngine.IAUserSession.IAProperties _theProperties;
        global::IAEngine.IAUserSession.IAUserProperties _theUserProperties;
        /// <summary>
        /// Non-null only while GetMembers runs its full-load path.
        /// </summary>
        System.Collections.ArrayList sortTemp;

        #region constructors 
        public IALevel() : base((global::IAEngine.IARoot)null) { }

        public IALevel(global::IAEngine.IARoot sender, string aName)
            : base(sender, aName)
        {
        }

        /// <summary>
        /// Expects the row to hold at least nine entries. DBNull entries become 0 or an empty
        /// string, and any failure is passed to IAReport.__e.
        /// </summary>
        public IALevel(global::IAEngine.IARoot sender, object[] a)
            : base(sender, a)
		{
			try
            {
				_theLevelNumber = Convert.IsDBNull(a[4]) ? 0 : Convert.ToInt32( a[4]);
				_theLevelType = Convert.IsDBNull(a[5]) ? 0 : Convert.ToInt32( a[5]);
				_theDimensionName = Convert.IsDBNull(a[6]) ? "" :  (string)a[6];
	            _theHierarchyName = Convert.IsDBNull(a[7]) ? "" :  (string)a[7];
	
				IAEngineRx.IABracketNameRx rx = new IAEngineRx.IABracketNameRx();
				// If splitting on the bracket pattern gives a single part, the hierarchy name is
				// taken as unqualified and prefixed. For example, dimension [Time] with hierarchy
				// [Year] becomes [Time].[Year].
				string [] split = rx.Split(_theHierarchyName);
				if (split.Length == 1)
					_theHierarchyName = _theDimensionName + "." + _theHierarchyName;
				
				_theLevelCardinality = Convert.IsDBNull(a[8]) ? 0 : Convert.ToInt32( a[8]);
            }
            catch (Exception e)
            {
                IAReport.__e(e,this,IAEngineEnum.IAExceptionCodes.IA_TXT_EX_LEVEL,
					"Level - root load","Access to type and level",true);
            };

        }

        #endregion

        #region specialized exposed functions and properities
        public global::IAEngine.IAUserSession.IAMemberSet GetMembers()
        {
            // A start of -1 selects the full, sorted load, and the count of 0 is then ignored.
            return GetMembers(-1, 0);
        }

        public global::IAEngine.IAUserSession.IAMemberSet GetMembers(int from, int count)
        {
			_theMemberSet = new global::IAEngine.IAUserSession.IAMemberSet(this);
			// Calculated members for the hierarchy are added before any regular member, so they
			// come first in the returned set.
			Session.CalcMembers.LoadForHierarchy(HierarchyName,new IABase.LoadDelegateObject(__delegate_load_calcs));
			// The Measures dimension always takes the full path, so from and count have no effect
			// there.
			if(DimensionName == "[Measures]"||from == -1)
			{
				 // Members are first collected through __delegate_load_tosort so they can be
				 // ordered with IARootCompare before being added. The list is set back to null
				 // after the copy.
				 sortTemp = new System.Collections.ArrayList();
				     global::IAEngine.IABaseMembers.GetMembers(baseSession,DimensionName,UniqueName,-1,0,new global::IAEngine.IABase.LoadDelegate(__delegate_load_tosort));
            	 sortTemp.Sort(new global::IAEngine.IARoot.IARootCompare());
				foreach (global::IAEngine.IAUserSession.IAMember m in sortTemp)
					_theMemberSet.Add(m);
				sortTemp = null;
			 	// KPIs are added last, and only on the full-load path.
			 	Session.Kpis.LoadKpis(DimensionName,HierarchyName,new global::IAEngine.IABase.LoadDelegateObject(__delegate_load_kpis));
			}
			else
			{
			 	  // The paged path adds members straight into the set in the order the base layer
			 	  // delivers them, with no sorting and no KPIs.
			 	  global::IAEngine.IABaseMembers.GetMembers(baseSession,DimensionName,UniqueName,from,count,new global::IAEngine.IABase.LoadDelegate(__delegate_load_subset));
			} 
			return _theMemberSet;
		}

		/// <summary>
		/// Returns only calculated measures; no base members are loaded.
		/// </summary>
		public IAMemberSet GetCalcMembersforMeasures()
		{
			_theMemberSet = new global::IAEngine.IAUserSession.IAMemberSet(this);
			Session.CalcMembers.LoadForDimension("[Measures]",new IABase.LoadDelegateObject(__delegate_load_calcs));
			return _theMemberSet;
		}

        /// <summary>
        /// Returns the same cardinality value as LevelCardinality.
        /// </summary>
        public int MemberCount
        {
            get
            {
                return _theLevelCardinality;
            }
        }

        public int LevelNumber
        {
            get
            {
                return _theLevelNumber;
            }
        }

        public int LevelType
        {
            get
            {
                return _theLevelType;
            }
        }

        public int LevelCardinality
        {
            get
            {
                return _theLevelCardinality; 
            }
        }

        /// <summary>
        /// Created on first access and reused on later reads.
        /// </summary>
        public IAProperties Properties
        { 	
            get 
            {
                if (_theProperties == null)
                {
                    _theProperties = new global::IAEngine.IAUserSession.IAProperties(this);
                }
                return _theProperties;
            }
        }

        public global::IAEngine.IAUserSession.IAUserProperties UserProperties
        {
            get
            {
				if (_theUserProperties == null)
					_theUserProperties = new global::IAEngine.IAUserSession.IAUserProperties(this);
                return _theUserProperties;
            }
        }

	    /// <summary>
	    /// Returns the raw values from the base layer without building member objects.
	    /// </summary>
	    public string[] GetPropertyValues (string aPropName,int from,int count)
        {
			return global::IAEngine.IABaseMembers.PropertyValues(baseSession,DimensionName,HierarchyName,UniqueName,aPropName,from,count);
		}

        /// <summary>
        /// Results are built through __delegate_load_property_subset into _theTempMemberSet.
        /// </summary>
        public global::IAEngine.IAUserSession.IAMemberSet FindMembersByPropertyValue(string aPropName, string aPropValue, int from, int count)
        {
			_theTempMemberSet = new global::IAEngine.IAUserSession.IAMemberSet(this);
			global::IAEngine.IABaseMembers.LoadMembersByProperty(baseSession, DimensionName, HierarchyName, UniqueName, aPropName, aPropValue, from, count, new global::IAEngine.IABase.LoadDelegate(__delegate_load_property_subset));
            return _theTempMemberSet;
        }

        public string DimensionName
        {
            get
            {
                return _theDimensionName;
            }
        }

        public global::IAEngine.IAUserSession.IADimension Dimension
        {
            get
            {
                return (global::IAEngine.IAUserSession.IADimension)myDimension;
            }
        }

        public string HierarchyName
        {
            get
            {
                return _theHierarchyName;
            }
        }

        public global::IAEngine.IAUserSession.IAHierarchy Hierarchy
        {
            get
            {
                return (global::IAEngine.IAUserSession.IAHierarchy)myHierarchy;
            }
        }

        #endregion

        #region provide an IAGetLevel
        /// <summary>
        /// These overrides let the base class resolve level, dimension and hierarchy names. The
        /// level name is this level's UniqueName.
        /// </summary>
        internal override object myLevel
        {
            get
            {
                return (object)this;
            }
        }

		internal override string myLevelName 
		{
			get
			{
				return this.UniqueName;
			}
		}

		internal override string myDimensionName 
			{
			get 
			{
				return _theDimensionName;
			}
		}

		internal override string myHierarchyName
		{
			get 
			{
				return _theHierarchyName;
			}
		}
		#endregion

		#region load delegates
		internal void __delegate_load(object[] a)
		{
			_theMemberSet.Add(new global::IAEngine.IAUserSession.IAMember(this, a));
		}
		internal void __delegate_load_subset(System.Object[] a)
		{
			_theMemberSet.Add(new global::IAEngine.IAUserSession.IAMember(this, a));
		}
		/// <summary>
		/// The calculated-member and KPI callbacks receive ready-made member objects and only cast
		/// them.
		/// </summary>
		internal void __delegate_load_calcs(System.Object a)
		{
			_theMemberSet.Add((global::IAEngine.IAUserSession.IAMember)a);
		}
		/// <summary>
		/// Writes into sortTemp, so it must run only while GetMembers has that list allocated.
		/// </summary>
		internal void __delegate_load_tosort(System.Object[] a)
		{
		  sortTemp.Add(new global::IAEngine.IAUserSession.IAMember(this, a));
		}
		internal void __delegate_load_kpis(System.Object a)
		{
			_theMemberSet.Add((global::IAEngine.IAUserSession.IAMember)a);
		}
		internal void __delegate_load_property_subset(System.Object[] a)
		{
			_theTempMemberSet.Add(new global::IAEngine.IAUserSession.IAMember(this, a));
		}
		#endregion

        /// <summary>
        /// Returns null when the base lookup finds no member, rather than throwing.
        /// </summary>
        public global::IAEngine.IAUserSession.IAMember FindMemberByName(string aName)
        {
            object[] memberValues;
            if (IABaseMember.FindMemberByName(this.baseSession, this.myDimensionName, this.myHierarchyName, this.myLevelName, aName, out memberValues))
                return new IAMember(this, memberValues);
            else
                return null;
        }
    }
}
