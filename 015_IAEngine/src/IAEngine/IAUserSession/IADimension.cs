/*
 * COM-visible dimension built from a metadata row, with lazily created hierarchies. The row
 * constructor reads the default hierarchy name, type, ordinal and cardinality from fixed array
 * slots, treating DBNull as empty or 0, and reports load errors through IAReport.__e. The
 * Hierarchies getter creates the collection on first use and makes its first entry current.
 * DefaultHierarchy is resolved by name once and then cached.
 */
namespace IAEngine.IAUserSession
{
    using System;
    using System.Runtime.InteropServices;
    using global::IAEngine.IAEngineEnum;
	using global::IAEngine.IAEngineRx;

    [ClassInterface(ClassInterfaceType.AutoDual)]
    [ComVisible(true)]
    public class IADimension : IARoot, IIADimension
    {
        private IAHierarchy _theCurrentHierarchy;
        private IAHierarchy _theDefaultHierarchy;
        private IAHierarchies _theHierarchies;
        private string _theDefaultHierarchyName;
        private int _theDimensionType;
        private int _theDimensionOrdinal;
        private int _theDimensionCardinality;

        /// <summary>
        /// Becomes false when the default hierarchy name had to be qualified with the dimension
        /// name in the row constructor.
        /// </summary>
        private bool isDimensionNameVisible = true;

        public IADimension()
            : base(null)
        {
        }
        public IADimension(IARoot sender)
			: base(sender)
		{
        }
		public IADimension(IARoot sender, string aName)
			: base(sender, aName)
		{
        }
        public IADimension(IARoot sender, object[] a)
			: base(sender, a)
		{
			try
			{
				// DEFAULT_HIERARCHY
				_theDefaultHierarchyName = Convert.IsDBNull(a[5]) ? "" : Convert.ToString(a[5]);
				IABracketNameRx tra = new IABracketNameRx();
				string[] tra_splits = tra.Split(_theDefaultHierarchyName);
				if (tra_splits.Length == 1)
				{
					_theDefaultHierarchyName = Name + "." + _theDefaultHierarchyName;
					isDimensionNameVisible = false;
				}
				_theDimensionType = Convert.IsDBNull(a[4]) ? 0 : Convert.ToInt32(a[4]);
				_theDimensionOrdinal = Convert.IsDBNull(a[6]) ? 0 : Convert.ToInt32(a[6]);
                _theDimensionCardinality = Convert.IsDBNull(a[7]) ? 0 : Convert.ToInt32(a[7]);
            }
			catch (Exception ex)
			{
				IAReport.__e(
					ex,
					this,
					IAExceptionCodes.IA_TXT_EX_DIMACCESS,
					"Dimension - root load",
					"Access to type and values",
					true);
			}
			// Runs after the try block, so the dimension is registered with the session's cache
			// even when loading the row failed.
			if (IAServiceCore.IAService.IsOptOption("LocalCubCache"))
			{
                IABaseSession.RegisterLocalCubCache((IABaseSession)baseSession, UniqueName);
			}
		}
        /// <summary>
        /// With several hierarchies, returns the first match in collection order. Otherwise it
        /// queries IABaseMember by the dimension's UniqueName and wraps the found row in a new
        /// IAMember. Returns null when nothing matches.
        /// </summary>
        public IAMember FindMemberByName(string aName)
        {
            IAHierarchies ihs = Hierarchies;
            if (ihs.Count > 1)
			{
				foreach (IAHierarchy ihr in ihs)
				{
					IAMember m = ihr.FindMemberByName(aName);
					if (m != null)
					{
						return m;
					}
				}
			}
			else
			{
				object[] f;
				if (IABaseMember.FindMemberByName(
                    (IABaseSession)baseSession,
					myDimensionName,
					aName, out f))
				{
					return new IAMember(this, f);
				}
			}
            return null;
        }
        public bool MeasureType
        {
            get { return (DimensionType == IADimTypes.MD_DIMTYPE_MEASURE || IsNamed("MEASURES")); }
        }
        public bool KpiType
        {
            get { return (DimensionType == IADimTypes.MD_DIMTYPE_KPI || IsNamed("KPIS")); }
        }

        public IAHierarchy CurrentHierarchy
        {
            get {
                // Self-assignment runs the Hierarchies setter, which sets the current hierarchy to
                // the first entry, or null when the collection is empty.
                if (_theCurrentHierarchy == null)
					Hierarchies = Hierarchies;
                return _theCurrentHierarchy;
            }
            set { _theCurrentHierarchy = value; }
        }
        public IAHierarchy GetCurrentHierarchy()
        {
            return CurrentHierarchy;
        }
        public string CurrentHierarchyName
        {
            get { return (CurrentHierarchy == null) ? null : CurrentHierarchy.UniqueName; }
            // Scans every hierarchy, so the last match wins; no match leaves the current hierarchy
            // unchanged.
            set
            {
                foreach (IAHierarchy hy in Hierarchies)
                    if (hy.IsNamed(value))
                        CurrentHierarchy = hy;
            }
        }
        public void SetCurrentHierarchy(IAHierarchy newHierarchy, object hint)
        {
            CurrentHierarchy = newHierarchy;
        }        

		public IADimTypes DimensionType
		{
			get { return (IADimTypes)_theDimensionType; }
		}
        public int GetDimensionType()
        {
            return (int)DimensionType;
        }
        public bool HasCalculatedMembers
        {
            get { return ((IASession)mySession).DimensionHasCalculatedMember(this); }
        }
        public bool Visible
        {
            get
            {
                return true;
            }
        }
        public bool IsVisible()
        {
            return Visible;
        }
		public string DefaultHierarchyName
		{
			get { return _theDefaultHierarchyName; }
		}
        public IAHierarchy DefaultHierarchy
        {
            get 
			{
				// After the row constructor the name is never null, so lookup is by name;
				// Hierarchies[0] is used only for dimensions made without a row. A found hierarchy
				// replaces the stored name with its UniqueName; a null lookup is retried on the
				// next access.
				if (_theDefaultHierarchy == null)
				{
					_theDefaultHierarchy = ((_theDefaultHierarchyName != null) ? Hierarchies[_theDefaultHierarchyName] : Hierarchies[0]);
					if (_theDefaultHierarchy != null)
						_theDefaultHierarchyName = _theDefaultHierarchy.UniqueName;
				}
				return _theDefaultHierarchy;
			}
        }
        public IAMember DefaultMember
        {
            get { return (DefaultHierarchy == null) ? null : DefaultHierarchy.DefaultMember; }
        }
        #region implementation hooks
        /// <summary>
        /// Gives the current hierarchy's unique name, or else the default one's when hierarchies
        /// exist; otherwise it gives the dimension's UniqueName.
        /// </summary>
        internal string NameForCalc
        {
            get 
			{ 
				string c1 = UniqueName; 
				string c2 = c1;
				if (Hierarchies.Count > 0)
				{
					if (CurrentHierarchy!=null)
					{
						c2 = CurrentHierarchy.UniqueName;
					}
					else 
					if (DefaultHierarchy!=null)
					{
						c2 = DefaultHierarchy.UniqueName;
					}
				}
				return (c2!=c1)?c2:c1; 
			}
        }
        internal override string myDimensionName
        {
            get { return UniqueName; }
        }
        internal override object myDimension
        {
            get { return this; }
        }
        #endregion
        #region child collection management
        public IAHierarchies Hierarchies
        {
            get
            {
                // The null test after new always passes, so the block runs once, on first access.
                // Assigning a new collection through the setter resets the current hierarchy.
                if (_theHierarchies == null 
					&& (_theHierarchies = new IAHierarchies(this)) != null)
				{
					CurrentHierarchy = _theHierarchies[0];
				}
                return _theHierarchies;
            }
            set
            {
                _theHierarchies = value;
                if (value != null && value.Count > 0)
				{
					CurrentHierarchy = value[0];
				}
				else
				{
					CurrentHierarchy = null;
				}
            }
        }
        #endregion

		public bool IsDimensionNameVisible
        {
            get { return isDimensionNameVisible; }
        }
	}
}
