using System;
using System.Runtime.InteropServices;

using IAEngine.IAEngineRx;
using IAEngine.IAEngineEnum;

namespace IAEngine.IAUserSession
{
    /// <summary>
    /// IAHierarchy provides access to a AS2K hierarchy.
    /// </summary>
    [ComVisibleAttribute(true)]
    [ClassInterfaceAttribute(ClassInterfaceType.AutoDual)]
    public class IAHierarchy : IARoot, IIAHierarchy
    {
        private IALevels _theLevels;
        private IAMember _theDefaultMember;
        private string _theDefaultMemberName;
        private string _theHighestMemberName;
        private string _theDimensionName;
        private IADimension _theDimension;
        private int _theStructure;
        private bool _isCubePre2005 = false;
        public bool IsCubePre2005
        {
            get { return _isCubePre2005; }
        }

        //used in agrgegate: checks wether the dimension is visible in Unique Name then we are removing the dimension name
        //from the UniqueName 
        private bool isDimensionNameVisible = true;


        private string _theDisplayFolder = "";
        /// <summary>
        /// The default constructor for the IAHierarchy object.
        /// </summary>
        public IAHierarchy(): base(null)
		{
		}

        public IAHierarchy(IARoot sender, object[] a) : base(sender, a)
        {
            try
            {
                _theDefaultMemberName = (Convert.IsDBNull(a[4]) ? "" : (string)a[4]);   // Member_Name or Default_Member
                _theHighestMemberName = (Convert.IsDBNull(a[5]) ? "" : (string)a[5]);   // highest member in the hierarchy
                _theStructure = (Convert.IsDBNull(a[6]) ? 0 : Convert.ToInt32(a[6]));   // type of relationship beteen levels
                _theDimensionName = (Convert.IsDBNull(a[7]) ? "" : (string)a[7]);       // the dimension this hierarchy belongs to
                _theDisplayFolder = (Convert.IsDBNull(a[8]) ? "" : (string)a[8]);       // hierarchy’s MDX_Groups  array
                // a[9] is cast straight to bool, so a non-DBNull value of any other type throws
                // here. Any throw in this block goes to the report below, and every field not yet
                // read keeps its default, e.g. _isCubePre2005 false and _theDisplayFolder empty.
                _isCubePre2005 = (!Convert.IsDBNull(a[9]) && (bool)(a[9]));		// pre 2005 cube can have Dimension in unique name

                //pre2005 cube: Unique Name does not have dimension Name | addning the dimension name
                //This is the only place where we are going to be using this
                IABracketNameRx rx = new IABracketNameRx();
                // When the splitter finds a single part, the dimension name is put in front of the
                // unique name and IsDimensionNameVisible turns false. For example, dimension
                // [Roots] with unique name [Roots] becomes [Roots].[Roots].
                String[] uniqueNameSplit = rx.Split(this.UniqueName);
                if (uniqueNameSplit.Length == 1) {
                    this.UniqueName = _theDimensionName + "." + this.UniqueName;
                    this.isDimensionNameVisible = false;
                }
                
                //12.0 Certain clients do not have the name set. Therefore we are going to if name is empty
                if (this.ShortName == null || this.ShortName == String.Empty) {
                    this.ShortName = this.Name;
                }
                //SB message provie does not provide the caption in meta event so the same is looked up from dimension
                if (this.Caption == null || this.Caption == String.Empty) {
                    // Dimension resolves through the parent or by _theDimensionName, so this
                    // fallback must stay after the fields above are read.
                    this.Caption = this.Dimension.Caption;
                }
                
            }
            catch (System.Exception ex)
            {
                // Failures are reported, not rethrown, so the constructor always completes and the
                // object can be only partly filled.
                object[] _report = new object[] { ex, this, IAExceptionCodes.IA_TXT_EX_HIERACCESS, "Hierarchy - root load", "Access to hierarchy details", true };
                IAReport.__e(_report);
            }
        }
        public IAMember FindMemberByName(string aName)
        {
            object[] a;
            if (IABaseMember.FindMemberByName(this.baseSession, this.myDimensionName, this.myHierarchyName, aName, out a))
                return new IAMember(this, a);
            else
                return null;
        }
        /// <summary>
        /// The collection of IALevel objects for this IAHierarchy.
        /// </summary>
        public IALevels Levels
        {
            get 
            {
                // Built on first read and reused afterwards.
                if (_theLevels == null)
                    _theLevels = new IALevels(this);
                return _theLevels;
            }
        }
        public IALevels GetLevels()
        {
            return this.Levels;
        }
        /// <summary>
        /// Our IADimension object.
        /// </summary>
        public IADimension Dimension
        {
            get
            {
                return (IADimension)myDimension;
            }
        }
        /// <summary>
        /// The name of the IAHierarchy's default member.
        /// </summary>
        public string DefaultMemberName
        {
            get { return _theDefaultMemberName; }
        }
        /// <summary>
        /// The default member for this IAHierarchy.
        /// </summary>
        public IAMember DefaultMember
        {
            get
            {
                // Up to three lookups run in order: the named member, a tree search for that
                // member itself, then the first member. Each later one runs only if the earlier
                // delegate call left the default member null. If all three fail this returns null,
                // and since only a non-null member is kept, the lookups run again on the next
                // read.
                if (_theDefaultMember == null)
                {
                    IABaseMembers.LookupMember(this.baseSession, _theDimensionName, this.UniqueName, _theDefaultMemberName, new IABase.LoadDelegate(__delegate_find_default_member));

                    if (_theDefaultMember == null)
                        new IABaseMembers(this.baseSession, this._theDimensionName, this.UniqueName, null, null, _theDefaultMemberName, IABaseMembers.IA_TREEOPS.IA_TO_SELF, new IABase.LoadDelegate(__delegate_find_default_member));

                    if (_theDefaultMember == null)
                        new IABaseMembers(this.baseSession, this._theDimensionName, this.UniqueName, IABaseMembers.IA_TREEOPS.IA_TO_FIRST, new IABase.LoadDelegate(__delegate_find_default_member));

                }
                return _theDefaultMember;
            }
        }
        private void _getDimension()
        {
            _theDimension = ((IADimensions)this.myDimensions)[_theDimensionName];
        }

        internal override string myHierarchyName { get { return this.UniqueName; } }
        internal override string myDimensionName { get { return this._theDimensionName; } }
        internal override object myHierarchy { get { return this; } }
        internal override object myDimension
        {
            get
            {
                // The parent's dimension is preferred and the lookup by _theDimensionName is the
                // fallback. A found dimension is kept, so neither runs again.
                if (this._theDimension == null)
                    this._theDimension = (IADimension)((IARoot)this.Parent).myDimension;
                if (this._theDimension == null)
                    this._getDimension();
                return this._theDimension;
            }
        }

        internal void __delegate_find_default_member(object[] a)
        {
            _theDefaultMember = new IAMember(this, a);
        }

        internal void __delegate_select_calc_as_default(object[] a)
        {
            // The first default member found wins; later calls leave it as it is.
            if(_theDefaultMember!=null)
                return;
            IACalcMember cm = new IACalcMember(this, a);
            // Only a calculated member of this hierarchy's own dimension is taken. Its name and
            // text are copied onto a plain IAMember bound to this hierarchy.
            if (((IADimension)this.myDimension).IsNamed(cm.DimensionName))
            {
                IAMember m = new IAMember(this , cm.Name);
                m.ShortName = cm.ShortName;
                m.Description = cm.Description;
                m.DimensionName = this._theDimensionName;
                m.HierarchyName = this.UniqueName;
                _theDefaultMember = m;
            }
        }

        /// <summary>
        /// The visibility of dimension name in UniqueName
        /// </summary>
        public bool IsDimensionNameVisible
        {
            get { return isDimensionNameVisible; }
        }

        internal String myHierarchyAggregateName
        {
            get
            {
                String uName = this.UniqueName;
                //if not a pre-2005 cube then there is no issue with the unique name
                if (!IsCubePre2005)
                {
                    return uName;
                }
                /* If a Pre-2005 Cube then the Unique name does not have the dimension name 
                 * [Roots].[All Roots] is represented as “[Roots]”
                 * [OU N].[OU N] is represented as “[OU N]”
                 */
                
                //We dont have to worry about root because for root all the uniquename is same name
                IABracketNameRx rx = new IABracketNameRx();
                String[] uniqueNameSplit = rx.Split(uName);

                //since we know uName always have [] we are splitting the text and southing it
                //check for hierarchies, if more than one hierarchy then dimension not accessible
                if (this.Dimension.Hierarchies.Count > 1)
                {
                    return uName;
                }
                //if the make of unique name if same as the contain then dimension is not visiable
                //in unique name remove it
                if (uniqueNameSplit[0] == uniqueNameSplit[1])
                {
                    return uniqueNameSplit[0];
                }

                return uName;
            }
        }

        internal string NameForCalc
        {
            get
            {
                // On pre-2005 cubes calculations use the dimension's unique name in place of the
                // hierarchy's.
                if (this.IsCubePre2005)
                    return this.Dimension.UniqueName;
                else
                    return this.UniqueName;
            }
        }
        /// <summary>
        /// The SB DisplayFolder property for the hierarchy.
        /// </summary>
        public string DisplayFolder
        {
            get { return _theDisplayFolder; }
        }

    }
}
