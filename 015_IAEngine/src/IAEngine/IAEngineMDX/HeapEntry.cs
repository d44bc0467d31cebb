using System;
using IAEngine.IAUserSession;
using IAEngine.IAUserCommand;


namespace IAEngine.IAEngineMDX
{
	/// <summary>
	/// HeapEntry stores a string value and an object value that represents the actual tuple value represented by the . string value
	/// together with flags indicating whether or not the value can be updated (not used), an indication of the input type etc.
	/// </summary>
	public class HeapEntry
	{
		/// <summary>
		/// Address in the owning heap; never 0, which the heap uses for "absent".
		/// </summary>
		internal	int			_a;					// heap address
		internal	string		_s;					// member name
		internal	object		_v;					// member value
		/// <summary>
		/// Override value, used in place of the original only while the flag below is set.
		/// </summary>
		internal	object		_vv;				// member set value
		internal	bool		_vv_set; 			// value updated bit
		internal	TokenEnum	_isa;				// member name type
		internal	object		_m;					// reference to MDX Tuple object
		internal	IA_MDX_Expression_Engine _parser; // parser 
		internal	bool		_dependentValue;	// dependent value bit
		internal	bool		_resolved;			// value has already been resolved (for session variables etc)

        /// <summary>
        /// Builds an entry with no tag or member.
        /// </summary>
        internal HeapEntry(int ax, string s,TokenEnum ttype): this(ax,s,ttype,null) {}

        /// <summary>
        /// Construct a heap entry with a specified address, member name, member name type, and optional tag.
        /// </summary>
        internal HeapEntry(int ax, string s,TokenEnum ttype, object tag)
        {
            _a=ax;
            _s=s;
            _isa=ttype;
            _m=tag;
        }
        /// <summary>
        /// The name type of the member
        /// </summary>
        public TokenEnum isa
        {
            get{return _isa;}
        }
        /// <summary>
        /// The object value 
        /// </summary>
        public object ObjectValue
        {
            get{return _v;}
            set{_v=value;}
        }
        /// <summary>
        /// The set value - equal to the object value unless the value has been updated 
        /// </summary>
        public object SetObject
        {
            // The override wins only while the flag is set; Reset clears the flag but keeps the
            // old override.
            get{return _vv_set ? _vv:_v;}
            set {_vv = value; _vv_set=true;}
        }

        /// <summary>
        /// The value as a double - equal to the object value unless the value has been updated 
        /// </summary>
        public double SetValue
        {
            // Converts whichever value is current; a null original gives 0 and a non-numeric one
            // throws.
            get{return _vv_set ? Convert.ToDouble(_vv):RealValue;}
            set {_vv = value; _vv_set=true;}
        }
        /// <summary>
        /// The value as a double.
        /// </summary>
        public double RealValue
        {
            get{return Convert.ToDouble(_v);}
            set {_v=value;}
        }
        /// <summary>
        /// The name of the member (or the string represnting an undefined value)
        /// </summary>
        public string Name
        {
            get{return _s;}
        }
        /// <summary>
        /// The unique name of the Tuple referred to (where applicable) else null.
        /// </summary>
        public string MemberName
        {
            // Assumes any tag is an IAMember; another tag type throws here.
            get { return _m==null ? null:((IAMember)_m).UniqueName;}
        }
        /// <summary>
        /// The member referred to (where applicable) else null.
        /// </summary>
        public IAMember BaseMember
        {
            get { return (IAMember)_m;}
            set { _m=value;}
        }

        /// <summary>
        /// True if the Member parameter is a Member type, false otherwise.
        /// </summary>
        public bool IsBaseMember
        {
            // Exact type test, so a subclass of IAMember is reported as not a member.
            get { return _m!=null && _m.GetType()==typeof(IAMember);}
        }

        /// <summary>
        /// Used to indicate that the value (rather than the name) was used to resolve the expression. Setting the dependent value bit once
        /// will set is permanently (this allows for single pass parsing as some elements are not known until later in the command
        /// line
        /// </summary>
        internal bool DependentValue
        {
            get { return _dependentValue;}
            // Or-assign: setting false never clears an earlier true.
            set { _dependentValue |= value;}
        }
        /// <summary>
        /// An optional object to store with the HeapEntry
        /// </summary>
        public object Tag
        {
            // Shares its field with BaseMember, so setting one replaces the other.
            get {return _m;}
            set { _m = value;}
        }

        /// <summary>
        /// The value as an object
        /// </summary>
        public object Value
        {
            // Boxes the current numeric value, so it throws the same way SetValue does for
            // non-numeric data.
            get { return this.SetValue;}
        }
        /// <summary>
        /// The indirect Address (HeapEntry stack address) of this heapEntry
        /// </summary>
        public int Address
        {
            get { return _a;}
        }

        /// <summary>
        /// Reset the set indicator
        /// </summary>
        public void Reset()
        {
            // Only the flag is cleared; the override value stays stored until set again.
            _vv_set=false;
        }
	}
}
