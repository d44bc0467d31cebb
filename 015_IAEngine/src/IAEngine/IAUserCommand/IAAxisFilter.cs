/*
 * Holds one axis filter's type, eliminate flag, two numbers, member set and hint, and saves and
 * loads them as an XML Filter node whose attributes are read in the order they are written.
 */
using System;
using System.Runtime.InteropServices;
using IAEngine.IAUserSession;
using IAEngine.IAEngineEnum;


namespace IAEngine.IAUserCommand
{
	[ClassInterface (ClassInterfaceType.AutoDual)]
	[ComVisible (true)]
    /// <exclude />
    internal class IAAxisFilter : IARoot, IIARoot
	{
		// constructors/destructor
		internal IAAxisFilter() : base((IARoot) null) { }
		/// <summary>
		/// Only this constructor creates a member set; the parameterless one leaves it null, and
		/// _xmlsave then skips it.
		/// </summary>
		internal IAAxisFilter(IARoot sender) : base(sender) 
		{
			_theMemberSet = new IAMemberSet(this);
		}
		// properties
		internal IAFilterTypeConstants FilterType
		{
			get { return _theType; }
			set { _theType = value; }
		}
		internal bool Eliminate
		{
			get { return _toEliminate; }
			set { _toEliminate = value; }
		}
		internal double Value_1
		{
			get { return _value1; }
			set { _value1 = value; }
		}
		internal double Value_2
		{
			get { return _value2; }
			set { _value2 = value; }
		}
		/// <summary>
		/// Invariant culture keeps saved text locale-independent: 1.5 is written as "1.5" even
		/// where the decimal separator is a comma, and _xmlload parses with the same culture.
		/// </summary>
		internal string Value_1_string { get { return _value1.ToString(System.Globalization.CultureInfo.InvariantCulture); } }
		internal string Value_2_string { get { return _value2.ToString(System.Globalization.CultureInfo.InvariantCulture); } }
		internal IAMemberSet MemberSet
		{
			get { return _theMemberSet; }
			// A non-null set is marked as a tuple, as _xmlload does for a loaded set.
			set 
			{ 
				_theMemberSet = value; 
				if (value != null) 
					_theMemberSet.SetIsTuple(true);
			}
		}
		internal object Hint { get { return _theHint; } set { _theHint = value; } }
		// methods
		internal void _xmlsave(IAXmlWriter _xmlw)
		{
			_xmlw._node("Filter");
			_xmlw._attr("Type","istype",((int)_theType).ToString());
			_xmlw._attr("Eliminate","isbool",_toEliminate.ToString());
			_xmlw._attr("Value1","value",Value_1_string);
			_xmlw._attr("Value2","value",Value_2_string);
			if (_theMemberSet != null) 
				_theMemberSet._xmlsave(_xmlw);
			_xmlw._end();
		}
		internal void _xmlload(IAXmlReader _xmlr, IAErrorBlock _errors)
		{
			// Without a Filter node, every setting keeps its current value.
			if (!_xmlr._match("Filter")) return;
			string _s;
			_xmlr._match("Type","istype",out _s);
			FilterType = (IAFilterTypeConstants)System.Convert.ToInt32(_s);
			_xmlr._match("Eliminate","isbool",out _s);
			Eliminate = System.Convert.ToBoolean(_s);
			_xmlr._match("Value1","value",out _s);
			Value_1 = System.Convert.ToDouble(_s, System.Globalization.CultureInfo.InvariantCulture);
			_xmlr._match("Value2","value",out _s);
			Value_2 = System.Convert.ToDouble(_s, System.Globalization.CultureInfo.InvariantCulture);
			_theMemberSet = new IAMemberSet(this);
			// A fresh member set replaces any earlier one before loading, so nothing from the old
			// set survives.
			_theMemberSet._xmlload(_xmlr, _errors);
			_theMemberSet.Tuple = true;
			// kludge to assure that axis filter is not active if there are no valid items.
			if (FilterType != IAFilterTypeConstants.FILTERTYPE_NONE
				&& !_theMemberSet.HasContent) FilterType = IAFilterTypeConstants.FILTERTYPE_NONE;
		}
		#region private data
		private bool _toEliminate = false;
		private double _value1 = 0.0;
		private double _value2 = 0.0;
		private IAMemberSet _theMemberSet = null;
		private object _theHint = null;
		// Settings
		private IAFilterTypeConstants _theType = IAFilterTypeConstants.FILTERTYPE_NONE;
		#endregion
	}
}
