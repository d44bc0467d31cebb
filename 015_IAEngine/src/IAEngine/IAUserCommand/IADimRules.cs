/*
 * Holds an ordered collection of dimension rules, each pairing a member set with an enabled flag,
 * and lets callers treat the enabled rules together as one selection. Most collection calls fan
 * out to each rule, and each rule forwards to its member set's Operation. XML save and load work
 * the same way, one "DimRule" node per rule. Queries such as the single-member checks, the
 * combined member set and the caption look only at enabled rules, while the Hierarchize setters,
 * drill calls and MDX generation visit every rule. IADimSelectionMembers is a separate collection
 * that starts out holding the member set it was built from.
 */
using System;
using System.Web;
using System.Web.Services.Protocols;
using System.Xml.Serialization ;
namespace IAEngine.IAUserCommand
{
	public class IADimRules : IARootCollection {
		public IADimRules(IARoot sender):base(sender) {}
		public	new IADimRule	this[object index] {get { return (IADimRule) _get_this(index); }}
		internal void	_xmlsave(IAXmlWriter _xmlw) {
			// A rule whose member set is null writes no node, so the saved output can hold fewer
			// rules than Count.
			for (int i=0 ; i<Count ; i++) this[i]._xmlsave(_xmlw) ;
		}
		internal void	_xmlload(IAXmlReader _xmlr
						,IAErrorBlock	_errors
						) {
			while (_xmlr._match("DimRule")) {
				IADimRule _dimRule = new IADimRule(this) ;
				_dimRule._xmlload(_xmlr,_errors) ;
				// A rule whose member set is null or loaded with no content is dropped, so every
				// rule added here has a non-null member set.
				if (_dimRule.MemberSet != null &&
					 _dimRule.MemberSet.HasContent) Add(_dimRule) ;
			}
		}

		/// <summary>
		/// Does this have enabled DimRules ?
		/// </summary>
		internal bool	HasDimRulesEnabled() {
			if (Count > 0) {
				foreach (IADimRule _dimRule in this) {
					if (_dimRule.Enabled)
						return true;
				}				
			}
			return false ;
		}

		/// <summary>
		/// Do the enabled DimRules have multiple members in total ?
		/// </summary>
		internal bool	DimRulesHaveMultipleMembers() {
			int		intCount = 0 ;
			if (Count > 0) {
				foreach (IADimRule _dimRule in this) {
					if (_dimRule.Enabled) {
						// Counts only enabled rules: a second enabled rule returns true at once,
						// and a first enabled rule with more than one member returns true on the
						// next line.
						if (++intCount > 1) return true ;
						if (_dimRule.IsSingleMemberEntry()) continue ;
						return true ;
					}
				}				
			}
			// Reached only with zero or one enabled rule. One enabled single-member rule gives
			// false, and no enabled rule gives true.
			return (intCount == 1) ? false : true ;
		}
		/// <summary>
		/// Get a DimRules single member (for an enabled DimRule that has a single member)
		/// </summary>
		internal IARoot	GetDimRulesSingleMember() {
			if (Count > 0) {
				foreach (IADimRule _dimRule in this) {
					// Takes the first enabled rule in order, so the result is that rule's single
					// member when DimRulesHaveMultipleMembers has returned false; with no enabled
					// rule it returns null.
					if (_dimRule.Enabled)
						return _dimRule.GetSingleMember ;
				}				
			}
			return null ;
		}

		/// <summary>
		/// AllMembersSet is a member set of all enabled DimeRules
		/// </summary>
		internal	IAUserSession.IAMemberSet	AllMemberSet {
												get {
													// A new set is built on every get, parented to this
													// collection's parent, so changes to it do not reach
													// the rules.
													IAUserSession.IAMemberSet	memberSet =
														new IAUserSession.IAMemberSet((IARoot) Parent) ;
													foreach (IADimRule _dimRule in this) {
														if (_dimRule.Enabled)
															memberSet.AddMemberSet(_dimRule.MemberSet) ;
													}
													return memberSet ;
												}
											}

		internal	string	AggregateHierName {
			get {
					string	hierarchyAggregateName = null ;
					foreach (IADimRule _dimRule in this) {
						if (_dimRule.Enabled) {
							foreach (IAUserSession.IAMember _m in _dimRule.MemberSet) {
								// Scans members of enabled rules in order and returns the first
								// non-empty aggregate name, or null when none has one.
								hierarchyAggregateName = _m.myHierarchyAggregateName ;
								if (hierarchyAggregateName != null &&
									hierarchyAggregateName.Length > 0)
									return hierarchyAggregateName ;
							}
						}
					}
					return null ;
				}
			}

		/// <summary>
		/// Return a short caption to identify this DimRules for the user
		/// </summary>
		/// <param name="ofLength">max size caption to create</param>
		internal string	AggregateCaption(int ofLength) {
			string		theCaption = null ;
			int			NumEntries = 0 ;
			foreach (IADimRule _dimRule in this) {
				if (_dimRule.Enabled) {
					foreach (IAUserSession.IAMember _m in _dimRule.MemberSet) {
						if (NumEntries > 0) theCaption += ", " ;
						NumEntries++ ;
						if (NumEntries > ofLength) break ;
						theCaption += _m.Caption ;
					}
				}
			}
			if (NumEntries > ofLength) theCaption += "..." ;
			// No enabled member at all yields the fixed caption "rules" rather than null.
			if (NumEntries <= 0) return "rules" ;
			return theCaption ;
		}

		internal bool	Hierarchize {set {foreach (IADimRule _dimRule in this) 
											_dimRule.Hierarchize = value ;
									}
				}

		internal bool	HierarchizePost {set {foreach (IADimRule _dimRule in this) 
												_dimRule.HierarchizePost = value ;
										}
				}

		internal void	Generate_Set_MDX(global::IAEngine.IAEngineMDX.IAEngineMDXGenerator m) {
							foreach (IADimRule _dimRule in this) {
								_dimRule.Generate_Set_MDX(m) ;
							}
						}

		/// <summary>
		/// The first rule that accepts the drill wins. A non-forced match in any rule is tried
		/// before any forced match.
		/// </summary>
		internal bool	DrillOn(IARoot member,IAAxis.DrillOnMode drillmode) {
									foreach (IADimRule _dimRule in this) {
										if (_dimRule.DrillOn(member,drillmode,false))
											return true ;
									}
									// get any that is hierarchically deeper
									foreach (IADimRule _dimRule in this) {
										if (_dimRule.DrillOn(member,drillmode,true))
											return true ;
									}
									return false ;
								}

		internal bool	CanDrillDownOn(IARoot member) {
								foreach (IADimRule _dimRule in this) {
									if (_dimRule.CanDrillDownOn(member))
										return true ;
								}
								return false ;
							}

		internal bool	CanDrillUpOn(IARoot member) {
								foreach (IADimRule _dimRule in this) {
									if (_dimRule.CanDrillUpOn(member))
										return true ;
								}
								return false ;
							}

		internal void	DrillModeChange(IAAxis.DrillOnMode fromMode,IAAxis.DrillOnMode toMode) {
							foreach (IADimRule _dimRule in this) {
								_dimRule.DrillModeChange(fromMode,toMode) ;
							}
						}
	}
	public class IADimRule : IARoot {
		private	IAUserSession.IAMemberSet	_memberSet;

		private	bool						_enabled = true ;

		public IADimRule(IARoot sender)	:base(sender) {}
		public	IAUserSession.IAMemberSet	MemberSet {get { return _memberSet ;} set {_memberSet = value ; }}
		public	bool		Enabled {get {return _enabled;} set {_enabled = value ; }}

		/// <summary>
		/// Dereferences the member set directly, so the rule must have one; rules loaded through
		/// the collection always do.
		/// </summary>
		internal	bool		IsSingleMemberEntry() {return _memberSet.SingleEntry;}
		internal	IARoot		GetSingleMember 
								{get {return _memberSet.Operation.GetSingleEntry ;}}


		internal void	Generate_Set_MDX(global::IAEngine.IAEngineMDX.IAEngineMDXGenerator m) {
							if (Enabled) {
								MemberSet.Generate_Set_MDX(m) ;
								m.M._list_item() ;
							}
						}

		internal bool	DrillOn(IARoot member,IAAxis.DrillOnMode drillmode,bool force) {
									return MemberSet.Operation.DrillOn(member,drillmode,force) ;
								}

		internal bool	CanDrillUpOn(IARoot member) {
								return MemberSet.Operation.CanDrillUpOn(member) ;
						}
		internal bool	CanDrillDownOn(IARoot member) {
								return MemberSet.Operation.CanDrillDownOn(member) ;
						}

		internal void	DrillModeChange(IAAxis.DrillOnMode fromMode,IAAxis.DrillOnMode toMode) {
							MemberSet.Operation.DrillModeChange(fromMode,toMode) ;
						}

		internal bool	Hierarchize {set {_memberSet.Hierarchize=value;}}
		internal bool	HierarchizePost {set {_memberSet.HierarchizePost=value;}}

		internal void	_xmlsave(IAXmlWriter _xmlw) {
			if (_memberSet != null) {
				_xmlw._node("DimRule") ;
				_xmlw._attr("Description","is",Description) ;
				// The flag is written as the text form of the bool, which Convert.ToBoolean reads
				// back in _xmlload.
				_xmlw._attr("Enabled","is",Convert.ToString(_enabled)) ;
				_memberSet._xmlsave(_xmlw) ;
				_xmlw._end() ;
			}
		}

		internal void	_xmlload(IAXmlReader _xmlr
						,IAErrorBlock	_errors
						) {
			string		s ;
			_xmlr._match("Description","is",out s) ;
			Description = s  ;
			// The Enabled attribute is read only when the format version is above 1; older
			// documents keep the default of true.
			if (IACommand.__XMLVN > 1) {
				string	enabled ;
				_xmlr._match("Enabled","is",out enabled) ;
				_enabled = Convert.ToBoolean(enabled) ;
			}
			// The member set is parented to this rule and replaces any earlier one.
			_memberSet = new IAUserSession.IAMemberSet(this) ;
			_memberSet._xmlload(_xmlr,_errors) ;
		}

	}
	/// <summary>
	/// Holds a IAMemberSet of  Selection Dimension Members
	/// </summary>
	public class IADimSelectionMembers : IARootCollection {
		/// <summary>
		/// The member set is both the parent and the first item of the collection.
		/// </summary>
		public IADimSelectionMembers(IAUserSession.IAMemberSet	ms) : base(ms) {
				Add(ms) ;
			}
		/// <summary>
		/// The member set
		/// </summary>
		public	new IAUserSession.IAMemberSet	this[object index] {get { return (IAUserSession.IAMemberSet) _get_this(index); }}
	}
}
