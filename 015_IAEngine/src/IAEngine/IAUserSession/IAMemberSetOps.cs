/*
 * Keeps, for one member set, three ordered lists of operation entries and turns them into an MDX
 * set expression. Positions hold what the set contains, in emitted order. Includes hold entries
 * added by drilling; they are the same objects also placed in positions. Excludes are subtracted
 * through EXCEPT. The public Add, Exclude and Remove methods edit these lists, and most of them
 * first call parent.MakesCollectionInvalid. DrillOn tries a fixed sequence of rules and stops at
 * the first one that changes the lists. _xmlsave and _xmlload store the three lists as Posn, Incl
 * and Excl nodes, in that order.
 */
namespace IAEngine.IAUserSession 
{

    using 	System;
    using	System.Collections;

    using global::IAEngine.IAEngineMDX;
    using global::IAEngine.IAEngineEnum;

	/// <summary>
	/// Exposed to COM with an automatically generated dual interface; each instance serves the
	/// single IAMemberSet handed to its constructor.
	/// </summary>
	[System.Runtime.InteropServices.ComVisible(true)]
	[System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)]
public class IAMemberSetOps
{
	/// <summary>
	/// Owning member set; it is told its collection is stale before edits, and it supplies the
	/// session and members for SingleEntry and XML loading.
	/// </summary>
	private IAMemberSet parent;

		/// <summary>
		/// Result of each drill rule; no_action tells DrillOn to go on to the next rule, while
		/// collapsed or expanded stops it.
		/// </summary>
		internal enum _drilledAction :int { no_action, collapsed, expanded};
		/// <summary>
		/// What an entry contributes to the set; any is a wildcard in the searches and emits
		/// nothing, and item falls through to the default branch of Generate_MDX, which emits the
		/// bare unique name.
		/// </summary>
		internal enum _opAction :int {any, children, descendants, xdescendants , leaves, item, tuple, exclude,
							mdx, levelmembers, firstchild, lastchild, lastsibling, parent, parentsiblings, siblings,
							firstsibling, nextmember, prevmember} ;

 		/// <summary>
 		/// ArrayList of _opEntry objects that refuses null; every search below skips hidden entries
 		/// except FindHidden.
 		/// </summary>
 		internal class _opList :ArrayList
		{
				internal _opList() :base()
				{}

				/// <summary>
				/// A null argument is dropped and -1 returned, so entries that _opEntry._xmlload
				/// could not rebuild simply vanish from the list.
				/// </summary>
				public override int Add(Object e)
				{
					if (e != null)
						return base.Add(e);
					return -1;
				}

		/// <summary>
		/// Virtual so _opInclList can keep its counters in step; ArrayList.Remove uses
		/// _opEntry.Equals, so the first field-equal entry is removed, not necessarily the same
		/// instance.
		/// </summary>
		internal virtual void RemoveEntry(_opEntry e)
		{
			Remove(e);

		}

		internal virtual void ClearEntries()
		{
			Clear();
		}

		/// <summary>
		/// Removes the first visible entry whose member matches by reference or unique name, whose
		/// action matches (any matches every action) and, when level is given, whose level matches;
		/// returns true if one was removed.
		/// </summary>
		internal bool RemoveOpEntry(IARoot member , IARoot level , _opAction action)
		{
		foreach (_opEntry p in this) 
			{
				if (p.Hide) 
					continue;
				// member.UniqueName is read whenever the reference differs, so member must not be
				// null.
				if ((p.Member == member || p.Name == member.UniqueName) // same member
					&& (action == _opAction.any || action == p.Action )
					) 
				{
					// A null level matches entries on any level, including those with none.
					if ( level == null 
						|| ( p.Level == level || p.LevelName == level.UniqueName) // same level
							)
						{
							RemoveEntry(p);
							// Returning right after the removal keeps the foreach from continuing
							// over a list it has just changed, which would throw.
							return true;
						}
            }
			}
	 	return false;
		}

		/// <summary>
		/// Repeats the single removal until nothing matches; each pass rescans from the start.
		/// </summary>
		internal void RemoveAllEntry(IARoot member , IARoot level , _opAction action)
		{
			while ( RemoveOpEntry(member , level , action) )
				;
		 }

		/// <summary>
		/// Removes and returns the first visible entry for which p.Member.NameStartsWith(e.Name)
		/// holds, so the caller can cascade from it; the entries scanned must have a member.
		/// </summary>
		internal _opEntry RemoveStartsWith(_opEntry e)
		{
		foreach (_opEntry p in this) 
			{
				if (p.Hide) 
					continue;
				if ( p.Member.NameStartsWith(e.Name) ) 
				{
					RemoveEntry(p);
					return p;
				}
		    }
			return null;
		}
		
		/// <summary>
		/// Each removed entry is itself used recursively as a new prefix before the loop looks for
		/// further matches of e. For example, removing A.B under prefix A then also removes entries
		/// matching A.B.
		/// </summary>
		internal void RemoveAllStartsWith(_opEntry e)
		{
			_opEntry	f;
			while ( (f = RemoveStartsWith(e)) != null )
				RemoveAllStartsWith(f);
		}

		/// <summary>
		/// First visible entry for member, matched by reference or unique name, with any action.
		/// </summary>
		internal _opEntry Find(IARoot member)
		{
			foreach (_opEntry p in this) 
			{
				if (p.Hide) 
					continue;
					if ( member == p.Member || member.UniqueName == p.Name) 
					{
						return p;
					}
			}
			return null;
		}

		/// <summary>
		/// Mirror of Find limited to hidden entries; _rule11 uses it to restore the entry that
		/// _rule13 hid.
		/// </summary>
		internal _opEntry FindHidden(IARoot member)
		{
		  foreach (_opEntry p in this)
		  {
			  if (p.Hide)
			  {
				  if (member == p.Member || member.UniqueName == p.Name)
				  {
					  return p;
				  }
			  }
		  }
		  return null;
		}

		/// <summary>
		/// ix-- after RemoveAt makes the entry that shifted into the freed slot get checked.
		/// Example: hidden entries at 0 and 1, remove 0, ix goes to -1 and then 0, and the old
		/// entry 1 is examined.
		/// </summary>
		internal void RemoveHidden()
		{
			for (int ix=0; ix<Count ;ix++)
			{
				if (((_opEntry) this[ix]).Hide)
					RemoveAt(ix--);
			}
		}

		/// <summary>
		/// Flags every entry in this list. Entries shared with another list or member set change
		/// there too, because the same objects are stored.
		/// </summary>
		internal void HideAll()
		{
			foreach (_opEntry p in this) 
			{
				p.Hide = true;
			}
		}

		internal void UnhideAll()
		{
			foreach (_opEntry p in this) 
			{
			        p.Hide = false;
			}
		}

		/// <summary>
		/// Like Find(member), but also requires the action to match unless action is any.
		/// </summary>
		internal _opEntry Find(IARoot member , _opAction action)
		{
			foreach (_opEntry p in this) 
			{
				if (p.Hide) 
					continue;
					if ( member == p.Member || member.UniqueName == p.Name) 
					{
						if ( action == _opAction.any || action == p.Action ) 
						{
							return p;
						}
					}
			}
			return null;
		}

		/// <summary>
		/// Reverse direction of RemoveStartsWith: the test is member.NameStartsWith(p.Name), with
		/// the argument member on the left.
		/// </summary>
		internal _opEntry FindStartsWith(IARoot member )
		{
			foreach (_opEntry p in this) 
			{
				if (p.Hide) 
					continue;
					if ( member.NameStartsWith(p.Name) ) 
					{
						return p;
					}
			}
			return null;
		}

		/// <summary>
		/// Scans from index from and leaves from on the match, so a caller must advance from past a
		/// hit before calling again or it gets the same entry. With no hit, from ends equal to
		/// Count.
		/// </summary>
		internal _opEntry FindStartsWith(IARoot member, ref int from)
		{
			while ( from < Count) 
			{
				_opEntry p = (_opEntry) this[from];
				if (p.Hide != true )
					if ( member.NameStartsWith(p.Name) ) 
					{
						return p;
					}
				from++;
			}
			return null;
		}

		// This member is a child of ...
		internal _opEntry ChildOf(IARoot member)
		{
			// Returns the first visible entry, other than the member itself, whose member is
			// exactly an IAMember and has the given member among its ascendants, compared by
			// unique name.
			foreach (_opEntry p in this) 
			{
				if (p.Hide )
					continue;
                if ( p.Name == member.UniqueName)  // Don't include the member itself
					continue;
				// IsMemberType compares the exact runtime type, so set, named-set, calculated and
				// icon entries are never reported as children here.
				if ( !p.IsMemberType) 
					continue;
				ArrayList	m = ((IAMember) p.Member).GetAscendants();
				foreach (IAMember a in m)
				{
					if  ( a.UniqueName == member.UniqueName) 
					{
						return p;
					};
				}
			}
			return null;
		}

		/// <summary>
		/// IndexOf uses Equals, so a field-equal entry also counts as found; when nothing matches,
		/// ee is appended at the end.
		/// </summary>
		internal void InsertAfter(_opEntry e ,_opEntry  ee)
		{
			int	ix = IndexOf(e);
			if (ix < 0)
			{
				Add(ee);
				return;
			}
			Insert(ix+1, ee);
		}
	}
	
	/// <summary>
	/// Wrapper Class for Including or Hierarchizing
	/// </summary>
	internal class _opInclList : _opList
	{
			/// <summary>
			/// Number of held entries flagged causedHierarchize or makesDistinct; any count above
			/// zero makes _generate_Set_MDXString wrap the set in Hierarchize or Distinct.
			/// </summary>
			private int	_hierarchize=0;
			private int _distinct=0;

			internal _opInclList() : base()
			{}

		/// <summary>
		/// Flags are counted only when the entry was actually stored. They are read at add time, so
		/// a flag set on an entry afterwards is not counted.
		/// </summary>
		public override int Add(object e)
		{
			int	rr =  base.Add(e);
			if (rr != -1) 
			{
				if (( (_opEntry) e).causedHierarchize) _hierarchize++;
				if (( (_opEntry) e).makesDistinct) _distinct++;
			}
            return rr;
		}

		/// <summary>
		/// Sets the flag before Add so the counter sees it.
		/// </summary>
		internal _opEntry AddHierarchize(_opEntry e)
		{
			e.causedHierarchize = true;
			Add(e);
            return e;
		}

		/// <summary>
		/// Counts once for Distinct and once for Hierarchize; _rule_E_last uses this so the
		/// appended children are both ordered and de-duplicated.
		/// </summary>
		internal _opEntry AddDistinctHierarchize(_opEntry e)
		{
			e.makesDistinct = true;
			AddHierarchize(e);
            return e;
		}
    
		/// <summary>
		/// Decrements only for flagged entries and never below zero. Removal through plain
		/// ArrayList.Remove, as in _rule7 and _rule11, leaves the counters unchanged.
		/// </summary>
		internal override void RemoveEntry(_opEntry e)
		{
			base.RemoveEntry(e);
			if (e.causedHierarchize)
			if (_hierarchize > 0)
				_hierarchize--;
			if (e.makesDistinct)
			if (_distinct > 0)
				_distinct--;
		}

		/// <summary>
		/// Clearing the list also resets both counters to zero.
		/// </summary>
		internal override void ClearEntries()
		{
			base.ClearEntries();
			_hierarchize = 0;
			_distinct = 0;
		}

		internal bool NeedsHierarchize
		{
		  get { return _hierarchize > 0; }
		  // Setting true adds one to the counter, while setting false drops it to zero whatever
		  // entries remain.
		  set { if (value == true ) _hierarchize++; else _hierarchize = 0; }
		}

		internal bool NeedsDistinct
		{
			get { return _distinct > 0; }
			set { if (value == true ) _distinct++; else _distinct = 0; }
		}

	}

		/// <summary>
		/// One operation on the set: a member, member set, named set or calculated member, plus an
		/// optional level, an action and a flag, or else a raw MDX string. Hide keeps the entry
		/// stored but keeps it out of the emitted MDX.
		/// </summary>
		internal class _opEntry
		{
			private IARoot member;
			private IARoot level;
			private _opAction action;
			private bool	didHierarchize;
			private bool	didDistinct;
			private bool	_hidden;
			/// <summary>
			/// Third DESCENDANTS argument when a level is set; SELF is used when it is null or
			/// empty.
			/// </summary>
			private string flag;
			private string  mdx;

			internal _opEntry(IARoot _member , IARoot _level , _opAction _action , string _flag)
			{
				action = _action;
				member = _member;
				level = _level;
				flag = _flag;
				didHierarchize = false;
				didDistinct = false;
			}
			internal _opEntry(IARoot _member , IARoot _level , _opAction _action) : this(  _member ,  _level ,  _action , null)
			{}
			internal _opEntry(IARoot _member ,_opAction _action) : this(  _member, null ,  _action , null)
			{}
			/// <summary>
			/// Raw-MDX entry: member and level stay null, so Name and LevelName return null for it.
			/// </summary>
			internal _opEntry(string aMDXString) 
			{
				mdx = aMDXString;
				action = _opAction.mdx;
			}

			/// <summary>
			/// Same hash, which with the inherited hash code is the same-instance case,
			/// short-circuits to true. Otherwise the entries are equal when Name, action, LevelName
			/// and Hide all match. o must be a non-null _opEntry.
			/// </summary>
			public override bool Equals(object o)
			{
				if (GetHashCode() == o.GetHashCode())
				  return true;
		
 
				if (Name == ((_opEntry) o).Name
					&& action == ((_opEntry) o).Action
					&& LevelName == ((_opEntry) o).LevelName
					&& Hide == ((_opEntry) o).Hide) 
					return true;
   
					return false;
			}

		 
		/// <summary>
		/// Keeps object's default hash, which Equals uses as its fast same-instance check.
		/// </summary>
		public override int GetHashCode()
		{
			return base.GetHashCode();
		}

        internal bool	Hide
		{
		  get { return _hidden; }
		  set { _hidden = value; }
		}

		internal _opAction	Action
		{
		  get { return action;}
		  set { action = value; }
		}

			internal IARoot Member
			{
				get { return member ;}
				set { member = value; }
			}

			internal IARoot Level
			{
				get { return level ;}
				set { level = value; }
			}

			/// <summary>
			/// Null for raw-MDX entries or entries without a member; otherwise the member's unique
			/// name, which is what the searches and the emitted MDX use.
			/// </summary>
			internal string Name
			{
				get { if (member == null ) return null;
						return member.UniqueName; }
			}

			internal string LevelName
			{
				get { if (level == null ) return null;
						return level.UniqueName; }
			}
		
			/// <summary>
			/// Exact type test: types derived from IAMember do not count.
			/// </summary>
			internal bool IsMemberType
			{
				get { return (member != null && member.GetType() == typeof(IAMember)); }
			}

			internal bool IsMemberSetType
			{
				get { return (member != null && member.GetType() == typeof(IAMemberSet)); }
			}

						
		internal bool causedHierarchize
		{
		  get { return didHierarchize; }
		  set { didHierarchize = value; }
		}

		internal bool makesDistinct
		{
			get { return didDistinct; }
			set { didDistinct = value; }
		}

			/// <summary>
			/// Appends this entry's fragment to the builder; the action selects the form, and most
			/// forms append a property to the member's unique name inside braces, for example
			/// {X.FIRSTCHILD}.
			/// </summary>
			internal void Generate_MDX(IA_MDXBuild m)
			{
				switch (action )
				{
					case _opAction.descendants:
						// With a level the output is DESCENDANTS(name, level, flag or SELF).
						if (level != null) 
						{
							m._clause_start("DESCENDANTS","(",")",",");
								m._list_item(this.Name);
								m._list_item(this.LevelName);
								if ( flag != null  && flag != String.Empty)
									m._list_item(this.flag);
								else
									m._list_item("SELF");
							m._clause_end();
						} 
						else
						{
							// Remove Descendants of other members in the set
							m._clause_start("EXCEPT","(",")",",");
								
								// Without a level, the member's DESCENDANTS form the first EXCEPT
								// argument and the builder's MDX_Semantic_Set for the same name
								// forms the second.
								m._clause_start("DESCENDANTS","(",")",",");
									m._list_item(this.Name);
								m._clause_end();

								m._list_item();
								m._list_item(m.MDX_Semantic_Set(this.Name));
							m._clause_end();
						}
					break;
					case _opAction.xdescendants:
						// DESCENDANTS(name, 0, AFTER), the member's descendants without the member
						// itself; _rule4 and _rule5 put this into excludes to collapse a member.
						m._clause_start("DESCENDANTS","(",")",",");
							m._list_item(this.Name);
							m._list_item("0");
							m._list_item("AFTER");
						m._clause_end();
					break;
					case _opAction.children:
						m._emit_string(this.Name);
						m._emit_string(".CHILDREN");
					break;
					case _opAction.leaves:
						m._clause_start("DESCENDANTS","(",")",",");
							m._list_item(this.Name);
							// The level argument is given as an empty item so LEAVES lands in the
							// third position.
							m._list_item(""); // level
							m._list_item("LEAVES");
						m._clause_end();
					break;
					case _opAction.tuple:
						// A member-set member is emitted as its own positions inside parentheses,
						// only when the builder accepts the clause; any other member emits its
						// unique name.
						if (this.IsMemberSetType)
						{
							if (m._clause_start(null,"(",")",","))
							{
								foreach (_opEntry p in ((IAMemberSet) member).Operation.Positions)
								{
									p.Generate_MDX(m);
									m._list_item();
								}
								m._clause_end();
							}
						}
						else
						{
							m._emit_string(this.Name);
						}
					break;
					// Raw MDX is emitted unchanged inside braces.
					case _opAction.mdx:
						m._clause_start(null,"{","}");
						m._emit_string(mdx);
						m._clause_end();
					break;
					case _opAction.levelmembers:
						m._clause_start(null,"{","}");
						m._emit_string(this.Name);
						m._emit_string(".MEMBERS");
						m._clause_end();
					break;
					case _opAction.firstchild:
						m._clause_start(null,"{","}");
						m._emit_string(this.Name);
						m._emit_string(".FIRSTCHILD");
						m._clause_end();
					break;
					case _opAction.lastchild:
						m._clause_start(null,"{","}");
						m._emit_string(this.Name);
						m._emit_string(".LASTCHILD");
						m._clause_end();
					break;
					case _opAction.lastsibling:
						m._clause_start(null,"{","}");
						m._emit_string(this.Name);
						m._emit_string(".LASTSIBLING");
						m._clause_end();
					break;
					case _opAction.parent:
						m._clause_start(null,"{","}");
						m._emit_string(this.Name);
						m._emit_string(".PARENT");
						m._clause_end();
					break;
					case _opAction.parentsiblings:
						m._clause_start(null,"{","}");
						m._emit_string(this.Name);
						m._emit_string(".PARENT.SIBLINGS");
						m._clause_end();
					break;
					case _opAction.siblings:
						m._clause_start(null,"{","}");
						m._emit_string(this.Name);
						m._emit_string(".SIBLINGS");
						m._clause_end();
					break;
					case _opAction.firstsibling:
						m._clause_start(null,"{","}");
						m._emit_string(this.Name);
						m._emit_string(".FIRSTSIBLING");
						m._clause_end();
					break;
					case _opAction.nextmember:
						m._clause_start(null,"{","}");
						m._emit_string(this.Name);
						m._emit_string(".NEXTMEMBER");
						m._clause_end();
					break;
					case _opAction.prevmember:
						m._clause_start(null,"{","}");
						m._emit_string(this.Name);
						m._emit_string(".PREVMEMBER");
						m._clause_end();
					break;
					// any and exclude contribute nothing; the default branch, which covers item,
					// emits the bare unique name.
					case _opAction.any:
					case _opAction.exclude:
					break;
					default:
						m._emit_string(this.Name);
					break;
				}
			}

			
		//* XMLLOAD
			internal  static _opEntry _xmlload(IARoot parent , IAXmlReader _xmlr , IAErrorBlock _errors) 
			{ 
			  // Reads a member attribute (iM, M, N, C or T) and then the required L, A, F, H and X
			  // attributes, in that order; a missing required one returns null, which _opList.Add
			  // then drops. The hide and distinct attributes are optional and default to false.
			  string aString;
			  IARoot member = null;
			  IALevel level;
			  _opAction action;
			  string flag;
			  bool    causedHierarchize;
			  string mdx;
			  bool   bHide;
			  bool bDistinct;
			  object[] args;
              
			  //* IARoot : Member or NamedSet
			  if ( _xmlr._match("iM","v",out aString))
			  {
					// The icon member is rebuilt from its stored data and registered with the
					// owning selection's IconMembers list. Failures there, including the casts,
					// are reported through IAReport and loading carries on.
					args = global::IAEngine.IAUserSession.IAIconMember._xmlload(_xmlr);
				  	member = (IARoot) new  global::IAEngine.IAUserSession.IAIconMember(parent, args);

					try 
					{
					   ((global::IAEngine.IAUserCommand.IADimSelection) ((IAMemberSet) parent).Parent).IconMembers.Add(
						(IAIconMember) member
						);
					}
					catch (Exception e)
					{
                      object[] obj = new object[] {
					   e,
					   null,
					   IAExceptionCodes.IA_TXT_EX_MEMBS,
					   "MembsetOps - Loading XML" ,
					   "Cannot set parent Iconstring" ,
					   false  };
					   IAReport.__e(obj);
					}

				    // Unless the NO MEMBER CHECK option is set, and only with an error block, the
				    // member is rebuilt from the session schema and then from a member lookup. If
				    // neither finds it, the miss is logged and recorded, and member becomes null.
				    // The icon member already registered above stays registered.
				    if (!IAServiceCore.IAService.IsOptOption("NO MEMBER CHECK") && _errors != null)
					{
						if (IABaseMember.FindSchemaMemberByName((IABaseSession) parent.baseSession, aString , out args )) 
							member = (IARoot) new IAIconMember(parent , args);
						else if (IABaseMember.FindMemberByName((IABaseSession) parent.baseSession,aString, out args )) 
							member = (IARoot) new IAIconMember(parent , args);
						else
						{
							global::DrameVo.IALog.Stat("Missing icon member " + aString);
							IABaseMember.Debug((IABaseSession) parent.baseSession);
							if (_errors != null)
							 _errors.Add(IAExceptionCodes.IA_TXT_ERR_MISSING_MEM , aString);
							 member = null;
						}
					}
				}

				else if ( _xmlr._match("M","v",out aString))
				{
					args = IAMember._xmlload(_xmlr);
					member = (IARoot) new IAMember(parent , args);

					if (!IAServiceCore.IAService.IsOptOption("NO MEMBER CHECK") && _errors != null)
					{
						if (IABaseMember.FindSchemaMemberByName((IABaseSession) parent.baseSession, aString , out args )) 
							member = (IARoot) new IAMember(parent , args);
						else if (IABaseMember.FindMemberByName((IABaseSession) parent.baseSession,aString, out args )) 
							member = (IARoot) new IAMember(parent , args);
						else
						{
							global::DrameVo.IALog.Stat("Missing member " + aString);
							IABaseMember.Debug((IABaseSession) parent.baseSession);
							if (_errors != null)
							 _errors.Add(IAExceptionCodes.IA_TXT_ERR_MISSING_MEM , aString);
							 member = null;
						}
					}
				}
				else if ( _xmlr._match("N","v",out aString))
				{
					// Named sets are looked up by name in the session; a miss is logged and
					// recorded and leaves member null.
					member = (IARoot) parent.Session.NamedSets[aString];
					if (member == null ) 
					{
						global::DrameVo.IALog.Stat("Missing named set " + aString);
						IABaseMember.Debug((IABaseSession) parent.baseSession);
						if (_errors != null)
						 _errors.Add(IAExceptionCodes.IA_TXT_ERR_MISSING_MEM , aString);
					}
				}
			else if ( _xmlr._match("C","v",out aString))
				{
					args = IACalcMember._xmlload(_xmlr);
					object[] found;
					// The stored calculated member is loaded directly when checking is switched
					// off, when there is no error block, or when the block holds no errors yet;
					// the lookups below run only otherwise.
					if ( IAServiceCore.IAService.IsOptOption("NO MEMBER CHECK") || _errors == null || _errors.Count == 0) 
					{
						if (args != null)
						  	member = (IARoot) IACalcMember._load(parent , args);
						else
							member = (IARoot) new IACalcMember(parent ,  aString);
					}
					else if (IABaseMember.FindSchemaMemberByName((IABaseSession) parent.baseSession, aString , out found )) 
					{
						// A successful lookup still loads from the stored args, not from found;
						// only a null found falls back to building from the name alone.
						if (found != null)
							member = (IARoot) IACalcMember._load(parent , args);
						else
							member = (IARoot) new IACalcMember(parent ,  aString);
					}
					else if (IABaseMember.FindMemberByName((IABaseSession) parent.baseSession,aString, out found )) 
					{
						if (found != null)
							member = (IARoot) IACalcMember._load(parent , args);
						else
							member = (IARoot) new IACalcMember(parent ,  aString);
					}
					else
					{
						global::DrameVo.IALog.Stat("Missing member " + aString);
						IABaseMember.Debug((IABaseSession) parent.baseSession);
						if (_errors != null)
							_errors.Add(IAExceptionCodes.IA_TXT_ERR_MISSING_MEM , aString);
						member = null;
					}
			}
			else if ( _xmlr._match("T","v",out aString))
			{
					// The value is the number of tuple members stored under the following Tuple
					// node. Each is loaded and, when checking applies, re-resolved; members not
					// found are skipped, so the tuple may end up shorter.
					int e = Convert.ToInt32(aString);
					object[] a;
					IAMember m;
					_xmlr._match("Tuple");
						
					IAMemberSet	_mset = new IAMemberSet(parent);
					_mset.SetIsTuple(true);
					//
					//* Load each member		
					//
					for (int o = 0; o < e ; o++)
					{
						a = IAMember._xmlload(_xmlr);
						m = new IAMember(parent , a);
						if (!IAServiceCore.IAService.IsOptOption("NO MEMBER CHECK") && _errors != null)
						{
							aString = m.Name;
							if (IABaseMember.FindSchemaMemberByName((IABaseSession) parent.baseSession, aString , out a )) 
								m = new IAMember(parent , a);
							else if (IABaseMember.FindMemberByName((IABaseSession) parent.baseSession,aString, out a )) 
								m = new IAMember(parent , a);
							else
							{
								global::DrameVo.IALog.Stat("Missing member " + aString);
								IABaseMember.Debug((IABaseSession) parent.baseSession);
								if (_errors != null)
									_errors.Add(IAExceptionCodes.IA_TXT_ERR_MISSING_MEM , aString);
								m = null;
							}
						}
						if (m != null)
							_mset.Operation.AddMember(m);
					}
					member = (IARoot) _mset;
			}

				//* Level
				if ( _xmlr._match("L","v",out aString))
				{
					// An empty L value means no level.
					level = aString != String.Empty? new IALevel(null , aString) : null;
				}
				else
					return null;
				//* Action
				if ( _xmlr._match("A","v",out aString))
				{
					// Enum.Parse throws on an unknown name, so renaming _opAction members makes
					// previously saved entries fail to load.
					action = (_opAction) Enum.Parse(typeof(_opAction) , aString);
				}
				else
					return null;
				
				//* Flag
				if ( _xmlr._match("F","v",out aString))
				{
					flag = aString;
				}
				else
					return null;
				
				//*Hierarchize
				if ( _xmlr._match("H","v",out aString))
				{
					 // Convert.ToBoolean accepts True or False in any letter case.
					 causedHierarchize = Convert.ToBoolean(aString);
				}
				else
					return null;
				//* MDX
				if ( _xmlr._match("X","v",out aString))
				{
					mdx = aString;
				}
				else
					return null;
				//* Hide
				bHide = false;
				if ( _xmlr._match("hide","v",out aString))
				{
					bHide = Convert.ToBoolean(aString);
				}
				//* Distinct
				bDistinct = false;
				if ( _xmlr._match("distinct","v",out aString))
				{
					bDistinct = Convert.ToBoolean(aString);
				}

				//
				// Construct the  _opEntry
				//
				
				_opEntry aopEntry = null;

				// Only an empty X yields a member entry, and only when a member was resolved; any
				// other X text yields a raw-MDX entry, and the member and level read above are
				// discarded.
				if ( mdx == String.Empty)
				{
					if (member != null)
						aopEntry = new _opEntry(member ,level , action , flag);
				}
				else
					aopEntry = new _opEntry(mdx);

				// Flags are restored after construction because none of the constructors take
				// them.
				if (aopEntry != null)
				{
					aopEntry.causedHierarchize = causedHierarchize;
					aopEntry.Hide = bHide;
					aopEntry.makesDistinct = bDistinct;
				}
			
				return  aopEntry;
			}
			
			/// <summary>
			/// Chooses the member attribute by exact runtime type and lets the member write its own
			/// data, then always writes L, A, F, H, X, hide and distinct in the order _xmlload
			/// reads them. Entries without a member, or with a type not listed, write no member
			/// attribute.
			/// </summary>
			internal void _xmlsave(IAXmlWriter _xmlw)
		{
			
			if (this.Member != null)
			{
				Type t = this.Member.GetType();

				if ( t == typeof(IAMember) )
				{
					_xmlw._attr("M","v",this.Name);
					((IAMember) this.Member)._xmlsave(_xmlw);
				}
				else if ( t == typeof(IACalcMember)) 
				{
					_xmlw._attr("C","v",this.Name);
					((IACalcMember) this.Member)._xmlsave(_xmlw);
                }
				else if ( t == typeof(IANamedSet)) 
				{
					_xmlw._attr("N","v",this.Name);
				}
				else if ( t == typeof(IAMemberSet)) 
				{
					// Stores the count first and then each position's member inside a Tuple node;
					// every position of the tuple set is cast to IAMember.
					_xmlw._attr("T","v",Convert.ToString(((IAMemberSet) this.Member).Operation.Positions.Count));
					//* Write out each Member
					_xmlw._node("Tuple");
					foreach (_opEntry p in ((IAMemberSet) this.Member).Operation.Positions)
						((IAMember) p.Member)._xmlsave(_xmlw);
					_xmlw._end();
                }
				else if ( t == typeof(IAIconMember))
				{
					_xmlw._attr("iM","v",this.Name);
					((IAIconMember) this.Member)._xmlsave(_xmlw);
				}
            }
			_xmlw._attr("L","v",this.LevelName);
			// The action is stored by enum name, matching the Enum.Parse in _xmlload.
			_xmlw._attr("A","v",Convert.ToString(this.Action));
			_xmlw._attr("F","v",flag);
			_xmlw._attr("H","v",Convert.ToString(this.didHierarchize));
			_xmlw._attr("X","v",this.mdx);
			_xmlw._attr("hide","v",Convert.ToString(this._hidden));
			_xmlw._attr("distinct","v",Convert.ToString(this.didDistinct));
		}
			

		}
			
			

	#region MEMBERSET OPERATION METHODS 
	/// <summary>
	/// All three lists start empty and the four flags start false.
	/// </summary>
	public	IAMemberSetOps(IAMemberSet _parent)
	{
		 parent = _parent;
		 _positions = new _opList();
		 _excludes = new _opList();
		 _includes = new _opInclList();
	}

	/// <summary>
	/// Each adder appends one new entry to positions; position order is the order of the emitted
	/// set.
	/// </summary>
	public void AddChildren(IARoot member )
	{
		 parent.MakesCollectionInvalid();
		_positions.Add( new _opEntry(member ,_opAction.children));
	}

	public void AddDescendants(IARoot member )
	{
		 parent.MakesCollectionInvalid();
		_positions.Add( new _opEntry(member ,_opAction.descendants));
	}

	public void AddDescendants(IARoot member , string aFlag)
	{
		 parent.MakesCollectionInvalid();
		_positions.Add( new _opEntry(member , null,  _opAction.descendants, aFlag));
	}

	public void AddLeaves(IARoot member )
	{
		 parent.MakesCollectionInvalid();
		_positions.Add( new _opEntry(member ,_opAction.leaves));
	}

	/// <summary>
	/// Unlike the other adders, this does not call MakesCollectionInvalid.
	/// </summary>
	public void AddMember(IARoot member)
	{
		_positions.Add( new _opEntry(member ,_opAction.item));
	}

	/// <summary>
	/// A descendants entry with a level, emitted as DESCENDANTS(member, level, SELF) or with aFlag
	/// in place of SELF.
	/// </summary>
	public void AddAtLevel(IARoot member , IARoot level)
	{
		 parent.MakesCollectionInvalid();
		 _positions.Add( new _opEntry(member , level ,_opAction.descendants ));
	}

	public void AddAtLevel(IARoot member , IARoot level, string aFlag)
	{
		 parent.MakesCollectionInvalid();
		 _positions.Add( new _opEntry(member , level ,_opAction.descendants , aFlag));
	}

	public void AddLevelMembers(IALevel aLevel)
	{
		 parent.MakesCollectionInvalid();
		// The level's member set is not embedded; its position entries are copied in by
		// AddMemberSet.
		IAMemberSet	mset = aLevel.GetMembers();
		AddMemberSet(mset);
	}

	public void AddFamily(IAMember ofMember)
	{
		// Invalidation happens through AddChildren, because AddMember does not invalidate.
		AddMember (ofMember);
		AddChildren (ofMember);
	}

	public void AddFirstChild(IAMember ofMember)
	{
		 parent.MakesCollectionInvalid();
		 _positions.Add( new _opEntry(ofMember ,_opAction.firstchild));
	}
	
	public void AddLastChild(IAMember ofMember)
	{
		 parent.MakesCollectionInvalid();
		 _positions.Add( new _opEntry(ofMember ,_opAction.lastchild));
	}

	public void AddLastSibling(IAMember ofMember)
	{
		 parent.MakesCollectionInvalid();
		 _positions.Add( new _opEntry(ofMember ,_opAction.lastsibling));
	}

	public void AddParent(IAMember ofMember)
	{
		 parent.MakesCollectionInvalid();
		 _positions.Add( new _opEntry(ofMember ,_opAction.parent));
	}

	public void AddParentSiblings(IAMember ofMember)
	{
		 parent.MakesCollectionInvalid();
		 _positions.Add( new _opEntry(ofMember ,_opAction.parentsiblings));
	}

	public void AddSiblings(IAMember ofMember)
	{
		 parent.MakesCollectionInvalid();
		 _positions.Add( new _opEntry(ofMember ,_opAction.siblings));
	}

	public void AddFirstSibling(IAMember ofMember)
	{
		 parent.MakesCollectionInvalid();
		 _positions.Add( new _opEntry(ofMember ,_opAction.firstsibling));
	}

	public void AddNextMember(IAMember ofMember)
	{
		 parent.MakesCollectionInvalid();
		 _positions.Add( new _opEntry(ofMember ,_opAction.nextmember));
	}
	
	public void AddPrevMember(IAMember ofMember)
	{
		 parent.MakesCollectionInvalid();
		 _positions.Add( new _opEntry(ofMember ,_opAction.prevmember));
	}

	public void AddMemberSet(IAMemberSet memberset)
	{
		//* This just expands out to be the entries that made this a member set
		 parent.MakesCollectionInvalid();
		// The same entry objects are added, not copies, so hiding an entry or changing its action
		// later affects both member sets.
		foreach (_opEntry p in memberset.Operation.Positions) 
		{
			_positions.Add(p);
		}
	}

	public void AddNamedSet(IANamedSet namedset)
	{
		 parent.MakesCollectionInvalid();
		_positions.Add( new _opEntry(namedset ,_opAction.item));
	}

	public void AddTuple(IARoot memberorset)
	{
		 parent.MakesCollectionInvalid();
		 _positions.Add( new _opEntry( memberorset , _opAction.tuple));
	}

	public void Exclude(IARoot member)
	{
		 parent.MakesCollectionInvalid();
		 _excludes.Add( new _opEntry(member , _opAction.item ));
	}

	public void ExcludeSet(IAMemberSet memberset)
	{
		 parent.MakesCollectionInvalid();
		
		// Shares entry objects with the other set in the same way as AddMemberSet.
		foreach (_opEntry p in memberset.Operation.Positions) 
		{
			_excludes.Add(p);
		}
	}

	public void AddMDX(string aMDXString)
	{
		 parent.MakesCollectionInvalid();
		_positions.Add (  new _opEntry(aMDXString) );
	}

	public void RemoveAll()
	{
		// ClearEntries also resets the include counters; the Hierarchize, PostHierarchize and
		// tuple flags are left as they are.
		_positions.ClearEntries();
		_excludes.ClearEntries();
		_includes.ClearEntries();
	}

	public void RemoveAll(IARoot member)
	{
		// Removes every visible entry for member from all three lists, with any action and on any
		// level.
		_positions.RemoveAllEntry(member , null , _opAction.any);
		_excludes.RemoveAllEntry(member , null , _opAction.any);
		_includes.RemoveAllEntry(member , null , _opAction.any);
	}

	public void RemoveDescendants(IARoot member)
	{
		// This and the other single-action removers drop at most one visible matching entry from
		// each list; hidden entries are not touched.
		_positions.RemoveOpEntry(member , null , _opAction.descendants);
		_excludes.RemoveOpEntry(member , null , _opAction.descendants);
		_includes.RemoveOpEntry(member , null , _opAction.descendants);
	}

	public void RemoveChildren(IARoot member)
	{
		_positions.RemoveOpEntry(member , null , _opAction.children);
		_excludes.RemoveOpEntry(member , null , _opAction.children);
		_includes.RemoveOpEntry(member , null , _opAction.children);
	}

	public void RemoveLeaves(IARoot member)
	{
		_positions.RemoveOpEntry(member , null , _opAction.leaves);
		_excludes.RemoveOpEntry(member , null , _opAction.leaves);
		_includes.RemoveOpEntry(member , null , _opAction.leaves);
	}

	public void RemoveMember(IARoot member)
	{
		_positions.RemoveOpEntry(member , null , _opAction.item);
		_excludes.RemoveOpEntry(member , null , _opAction.item);
		_includes.RemoveOpEntry(member , null , _opAction.item);
	}

	public void RemoveLevel(IARoot member , IARoot level)
	{
		_positions.RemoveOpEntry(member , level , _opAction.descendants);
		_excludes.RemoveOpEntry(member , level , _opAction.descendants);
		_includes.RemoveOpEntry(member , level , _opAction.descendants);
	}

       #endregion

       #region MEMBER SET MDX CONSSTRUCTION METHODS AND PROPERTIES
	/// <summary>
	/// MDX of the first raw-MDX entry in braces, or null when there is none; all other entries are
	/// ignored.
	/// </summary>
	internal string MDXExpression
	{
 	  get { 
			IA_MDXBuild m = new IA_MDXBuild();
			foreach (_opEntry p in _positions ) 
			{ 
				if (p.Action != _opAction.mdx)
					continue;
				p.Generate_MDX(m);
				return m.MDX_string();
			}
			return null;
		}
	}

	/// <summary>
	/// The live list is returned, so callers can change the set without invalidating the parent.
	/// </summary>
	internal _opList	Positions 
	{ 
			get { return _positions; }
	}

	//* DrillOn FAST DRILL
	public bool DrillOn(IARoot member , global::IAEngine.IAUserCommand.IAAxis.DrillOnMode drillmode)
	{
		return DrillOn(member , drillmode , true);
	}

	internal void DrillModeChange(global::IAEngine.IAUserCommand.IAAxis.DrillOnMode fromMode , global::IAEngine.IAUserCommand.IAAxis.DrillOnMode toMode)
	{
		// Switching to EXPAND drops entries hidden by the PARENT_ONLY rules. Switching to
		// PARENT_ONLY takes drilled entries out of positions and empties includes and excludes.
		// Other target modes change nothing.
		switch (toMode )
		{
			default:
				return;
			case global::IAEngine.IAUserCommand.IAAxis.DrillOnMode.EXPAND:
				_positions.RemoveHidden();
				break;
			case global::IAEngine.IAUserCommand.IAAxis.DrillOnMode.PARENT_ONLY:
				foreach (_opEntry e in  _includes)
					_positions.Remove (e );
				_includes.ClearEntries();
				_excludes.ClearEntries();
				break;
		}
	}

	public bool CanDrillUpOn(IARoot member)
	{
		IAMember m = member as IAMember;
		// Needs a parent member as well as the member having children.
		return m != null && m.ParentMember != null && m.IsParent;
	}

	public bool CanDrillDownOn(IARoot member)
	{
		IAMember m = member as IAMember;
		return m != null && m.IsParent;
	}

	public bool DrillOn(IARoot member , global::IAEngine.IAUserCommand.IAAxis.DrillOnMode drillmode  , bool force)
	{
		// Returns true on the first rule that changes the lists; false when no rule applies or the
		// mode is neither EXPAND nor PARENT_ONLY. The last-resort rules run only with force, and
		// they always succeed. Rules 5 onward and 13 onward cast member to IAMember.
		parent.MakesCollectionInvalid();
		switch (drillmode )
		{
			case global::IAEngine.IAUserCommand.IAAxis.DrillOnMode.EXPAND:
				//* COLLAPSE
				if ( _rule1(member) != _drilledAction.no_action) { return true; } // removes expanded children or descendants
 				if ( _rule2(member) != _drilledAction.no_action) { return true; } // expand ie ( remove from exclude list )
				if ( _rule3(member) != _drilledAction.no_action) { return true; } // remove children of a listed member
				if ( _rule4(member) != _drilledAction.no_action) { return true; } // remove any children in member set 
				//* EXPAND
				if ( _rule5(member) != _drilledAction.no_action) { return true; } // exclude all descendants of ascendants
				if ( _rule6(member) != _drilledAction.no_action) { return true; } // include children 
				if ( _rule7(member) != _drilledAction.no_action) { return true; } // remove parent's children from include list
				if ( _rule8(member) != _drilledAction.no_action) { return true; } // include children when an ascendant is listed
				if ( force == true && _rule_E_last(member) != _drilledAction.no_action) { return true; } // Expand Last Resort
				break;
			case global::IAEngine.IAUserCommand.IAAxis.DrillOnMode.PARENT_ONLY:
				//* COLLAPSE
				if ( _rule11(member) != _drilledAction.no_action) { return true; } // remove member & children from member list 
				if ( _rule12(member) != _drilledAction.no_action) { return true; } // remove member children from member list 
				//* EXPAND
				if ( _rule13(member) != _drilledAction.no_action) { return true; } // hide member & add children 
				if ( _rule14(member) != _drilledAction.no_action) { return true; } // replace parent with member & children 
				if ( _rule15(member) != _drilledAction.no_action) { return true; } // replace ascendants with member & children 
				if (force && _rule_P_last(member) != _drilledAction.no_action) { return true; } // Drill Down Last Resort
				break;
	  }
		return false;
	}

	public bool	Hierarchize
	{
			// Forces the Hierarchize wrapper even when no include entry asks for it.
			get { return _hierarchize; }
			set { _hierarchize = value; }
	}

	public bool	PostHierarchize
	{
			// Adds POST as the second Hierarchize argument whenever that wrapper is emitted.
			get { return _posthierarchize; }
			set { _posthierarchize = value; }
	}

	public bool DistinctSet
	{  
		get { return _distinct; }
		set { _distinct = value; }
	}

	internal bool ContainsOnlyTuples
	{
		get { 
			// An empty positions list also yields true, which makes Tuple true for an empty set.
			foreach (_opEntry e in _positions)
			{
				if (e.Action != _opAction.tuple)
					return false;
			}
			return true;
		}
	}

	internal bool ContainsMemberSets
	{
		get { 
			// True only when there is at least one entry and every entry's member is exactly an
			// IAMemberSet.
			foreach (_opEntry p in _positions)
			{
				if (!p.IsMemberSetType) return false;
			}
			return _positions.Count > 0;
		}
	}

	//* Tuple
	public bool Tuple 
	{ 
		// Either flagged explicitly or implied by every position being a tuple entry.
		get { return setAsTuple == true || ContainsOnlyTuples ; }
		set { 	setAsTuple = value ;}
	}

       #endregion

       #region MEMBERSET SEMANTIC PROPERTIES

	public bool	HasContent
	{
			// Hidden entries count as content.
			get { return _positions.Count > 0;}
	}

	public bool	HasCalculatedMember
	{
		get { 
			foreach (_opEntry p in _positions)
			{
				if ( p.Member == null) continue;
				if ( p.Member.GetType() == typeof(IANamedSet)) continue;
				if ( p.Member.GetType() == typeof(IALevel)) continue;

				// The first nested member set decides the answer at once; later entries are not
				// examined.
				if ( p.Member.GetType() == typeof(IAMemberSet))
					return ((IAMemberSet) p.Member).HasCalculatedMember ;
            
				// Any member left at this point is cast to IAMember.
				if (((IAMember) p.Member).IsCalculatedMember) 
					return true;
			}
			return false;
		}
	}

	public	ArrayList	CalculatedMembers
	{
		get { 
			ArrayList	rr = new ArrayList();
			// Only direct entries are collected; calculated members inside nested member sets are
			// not.
			foreach (_opEntry p in _positions)
			{
				if ( p.Member == null) continue;
				if ( p.Member.GetType() == typeof(IANamedSet)) continue;
				if ( p.Member.GetType() == typeof(IALevel)) continue;
				if ( p.Member.GetType() == typeof(IAMemberSet)) continue;
				if (((IAMember) p.Member).IsCalculatedMember) 
					rr.Add (((IAMember) p.Member));
			}
			return rr;
		}
	}

        public bool HasOperations
	{
		get {
			// Hidden entries are included, and so is any non-item action, raw MDX among them.
			foreach (_opEntry p in _positions) 
			{
				if ( p.Action != _opAction.item )
					return true;
			}
			return false;
		}
	}

	internal bool SingleEntry
		{
			get { 
				// Requires at least one position, since _positions[0] is read when Count is 0 or
				// 1.
				if (_positions.Count > 1)
					return false;
				if (((_opEntry) _positions[0]).Action != _opAction.item)
					return false;
				else
				{
					_opEntry	o = (_opEntry) _positions[0];
					// A single named set counts only if it resolves to exactly one member, which
					// requires refreshing the parent's collection.
					if (o.Member.GetType() == typeof(IANamedSet))
						{
							parent.MakesCollectionInvalid();
							return parent.Count == 1;
						}
					return true;
				}
			}
		}

	private IARoot	GetMemberFromPossibleNamedSet(IARoot m)
	{
		// Named sets are resolved and unwrapped recursively to their first member; each resolved
		// set must be non-empty.
		if (m == null) return null;
		if (m.GetType() == typeof(IANamedSet))
		{
			IAMemberSet	mset = ((IANamedSet) m).ResolveNamedSet();
			return GetMemberFromPossibleNamedSet(mset[0]);
		}
		return m;
	}

	internal void SingleEntryAsString(IA_MDXBuild m)
	{
		// Requires a first position. For a named set, the unique name of the parent's first member
		// is emitted instead of the set.
		_opEntry e = (_opEntry) _positions[0];
		if (e.Member.GetType() == typeof(IANamedSet))
		{
			parent.MakesCollectionInvalid();
			m._emit_string(parent[0].UniqueName);
		}
		else
			e.Generate_MDX(m);

	}


	
	
	internal	IARoot	GetSingleEntry
	{
		get 
		{
			// Looks only at the first position, whether or not others follow or it is hidden.
			if (_positions.Count > 0)
			{
				_opEntry	e = (_opEntry)_positions[0];
				return GetMemberFromPossibleNamedSet(e.Member);
			}
			return null;
		}
	}

	// RULE 1: collapse member x, and remove descendant/child of x from list  : remove INCL = Member DESC or Children of Member

	internal _drilledAction _rule1(IARoot member)
	{
		// Applies when member has a children or descendants entry in includes.
		_opEntry e = _includes.Find(member , _opAction.children);
		if ( e == null)
			e = _includes.Find(member , _opAction.descendants);
		if ( e == null)
			return _drilledAction.no_action;
		else
		{
			_includes.RemoveEntry(e);
			_positions.RemoveEntry(e);
			// Include entries are the same objects as in positions, so each is removed from both.
			// Example: X and then its child C were expanded; C's children entry has X among C's
			// ascendants and goes too.
			while ( (e = _includes.ChildOf(member)) != null )
			{
				_includes.RemoveEntry(e);
				_positions.RemoveEntry(e);
			}
			while ( (e = _positions.ChildOf(member)) != null )
			{
				_positions.RemoveEntry(e);
			}
			return _drilledAction.collapsed;
		}
	}

	// RULE 2: expand member x, and remove and exclusions to it in the list

		internal _drilledAction _rule2(IARoot member)
	{
		// Any visible exclude for member, such as an xdescendants entry from _rule4 or _rule5, is
		// dropped so its descendants appear again.
		_opEntry e = _excludes.Find(member);
		if (e != null) 
		{
			_excludes.RemoveEntry(e);
			return _drilledAction.expanded;
		}
		return _drilledAction.no_action;
	}

	// RULE 3: member x is in list, remove its children from the list

	internal _drilledAction _rule3(IARoot member)
	{
		// Only an item entry whose descendants are also listed counts; otherwise the next rule is
		// tried.
		_opEntry e = _positions.Find(member , _opAction.item);

		if ( e == null) return _drilledAction.no_action;

		if ( _positions.ChildOf(e.Member) != null)
		{
			_opEntry k;
			while ( (k= _positions.ChildOf(e.Member)) != null)
				_positions.RemoveEntry(k);
			return _drilledAction.collapsed;
		}
		else
		{
			return _drilledAction.no_action;
		}
	}

	//
	// RULE 4: member x is in the list with an operation: collapse it, or expand it to its children
	//
	internal _drilledAction _rule4(IARoot member)
	{
		_opEntry e =  _positions.Find(member);
		if (e == null)
			return _drilledAction.no_action;
		// children and leaves collapse to the bare item plus an exclusion of everything below it.
		// descendants collapses to item and drops include and exclude entries under its name. item
		// expands by inserting a children entry directly after it. An exclude entry is simply
		// removed.
		switch (e.Action )
		{
			case _opAction.children :
				e.Action = _opAction.item;
				_excludes.Add(new _opEntry(member ,(IARoot) null ,_opAction.xdescendants));
				return _drilledAction.collapsed;
			case _opAction.descendants :
				e.Action = _opAction.item;
				_includes.RemoveAllStartsWith(e);
				_excludes.RemoveAllStartsWith(e);
				return _drilledAction.collapsed;
			case _opAction.leaves :
				e.Action = _opAction.item;
				_excludes.Add(new _opEntry(member ,(IARoot) null ,_opAction.xdescendants));
				_includes.RemoveAllStartsWith(e);
				return _drilledAction.collapsed;
			case _opAction.item :
				_opEntry k;
				while ( (k = _positions.ChildOf(e.Member)) != null)
					_positions.RemoveEntry(k);
				// Add the member's children after it
				k = new _opEntry(e.Member , null , _opAction.children);
				// The children entry goes right after the member, so the emitted set lists them
				// together, and it is also shared into includes so _rule1 can collapse it.
				_positions.InsertAfter(e , k);
				_includes.Add(k);
				_excludes.RemoveOpEntry(e.Member , null , _opAction.any);
				return _drilledAction.expanded;
			case _opAction.exclude :
				_positions.Remove(e);
				_excludes.RemoveOpEntry(e.Member , null , _opAction.any);
				return _drilledAction.expanded;
			default:
				return _drilledAction.no_action;
		}
	}

	// RULE 5: an ascendant of the member x is in the list as descendants, drilling to member x :
	//  exclude the descendants of member x

	internal _drilledAction _rule5(IARoot member)
	{
		// When some ascendant is listed with descendants, member's own descendants are excluded
		// through DESCENDANTS(member, 0, AFTER).
		IAMember	m = (IAMember) member;
		ArrayList	aa = m.GetAscendants();

		foreach (IAMember a in aa) 
		{
			_opEntry p = _positions.Find(a , _opAction.descendants);
			if (p != null)
			{
				_opEntry e = new _opEntry(member , null , _opAction.xdescendants);
				_excludes.Add(e);
                return _drilledAction.collapsed;
			}
		}
		return _drilledAction.no_action;
	}

	// RULE 6: parent of the member x is in the includes list (cannot be in main list), drilling to member x :
	//  parent list => include list

	internal _drilledAction _rule6(IARoot member)
	{
		// Applies when member's parent has any visible entry in includes. The new children entry
		// is counted for Hierarchize, so the appended children are ordered under their parent in
		// the output.
		IAMember	m = ((IAMember) member).ParentMember;

		if (m == null )
			return _drilledAction.no_action;

		_opEntry p = _includes.Find(m);
		if (p == null) 
			return _drilledAction.no_action;

		p = new _opEntry(member , null , _opAction.children);
		_includes.AddHierarchize(p);
		_positions.Add(p);

		return _drilledAction.expanded;
	}


	// RULE 7: children of the parent of member x are in the includes list : remove them
	//
	internal _drilledAction _rule7(IARoot member)
	{
		IAMember	m = ((IAMember) member).ParentMember;

		if (m == null )
			return _drilledAction.no_action;

		// Removed with plain Remove, so the include counters are not decremented here.
		_opEntry p = _includes.Find(m , _opAction.children);
		if (p == null) 
			return _drilledAction.no_action;

		_includes.Remove(p);
		_positions.Remove(p);
		return _drilledAction.collapsed;
	}

	// RULE 8: an ascendant of the member x is in the list , drilling to member x :
	//  add Member x.children to the includes list
	

	internal _drilledAction _rule8(IARoot member)
	{
		IAMember	m = ((IAMember) member);
		ArrayList	aa = m.GetAscendants();

		foreach (IAMember a in aa) 
		{
			_opEntry p;
			// Any listed ascendant, with any action, is enough; the first one found in ascendant
			// order decides.
			if ( (p = _positions.Find(a , _opAction.any)) != null)
			{
				// Add the member, children
				p = new _opEntry(member , null , _opAction.children);
				_includes.AddHierarchize(p);
				_positions.Add(p);

				return _drilledAction.expanded;
			}
		}
		return _drilledAction.no_action;
	}

	internal _drilledAction	_rule_E_last(IARoot member)
	{
		// The children entry is flagged for both Distinct and Hierarchize, so the emitted set
		// becomes Distinct(Hierarchize(...)).
		_opEntry e = new _opEntry(member , null , _opAction.children);
		_includes.AddDistinctHierarchize(e);
		_positions.Add(e);
		return _drilledAction.expanded;
	}


	// PARENTWISE 

	
	// RULE 11: collapse member x and its children  if exists, and remove descendant list : remove only Children of Member , and Member
	internal _drilledAction _rule11(IARoot member)
	{
		// PARENTWISE only

		_opEntry e = _includes.Find(member , _opAction.children);

		// Applies only when member's children entry is in includes; it is removed from includes
		// and positions first.
		if (e == null) 
			return _drilledAction.no_action;

		_includes.Remove(e);
		_positions.Remove(e);

		// Three cases follow. Member's own item is in includes (from _rule_P_last), so it is
		// removed and everything is shown again. Member has a hidden entry (from _rule13), so the
		// visible duplicate is dropped and the hidden one restored. Otherwise the parent with its
		// children replaces member. Without a parent the rule still reports collapsed.
		if ( (e = _includes.Find(member)) != null)
		{
			_includes.Remove(e);
			_positions.Remove(e);
			_positions.UnhideAll();
			return _drilledAction.collapsed;
		}
		else if ( (e = _positions.FindHidden(member)) != null)
		{
			// k is the visible item _rule13 added beside the hidden original.
			_opEntry k = _positions.Find(member);
			if (k != null) _positions.Remove(k);
    
			e.Hide = false;
			_positions.UnhideAll();
			return _drilledAction.collapsed;
		}
		else 
		{
			IAMember m = ((IAMember) member).ParentMember;
			if ( m != null)
			{	
				e = _positions.Find(member);
				if (e != null) _positions.Remove(e);

				_opEntry k = new _opEntry(m , null , _opAction.item);
				_positions.Add(k);
				_opEntry a = new _opEntry(m , null , _opAction.children);
				_includes.Add(a);
				_positions.Add(a);
				return _drilledAction.collapsed;
			}
			else
				return _drilledAction.collapsed;
		}
	}
	// RULE 12: member x is in list, remove its children, if exists
	internal _drilledAction _rule12(IARoot member)
	{
		_opEntry e = _positions.Find(member);

		if (e != null)
		{
			if ( _positions.ChildOf(e.Member) != null)
			{
				// ChildOf runs twice per pass: once to test and once to fetch the entry to remove.
				while ( _positions.ChildOf(e.Member) != null)
					_positions.RemoveEntry( _positions.ChildOf(e.Member));
				return _drilledAction.collapsed;
			}
		}

		return _drilledAction.no_action;
	}

	// RULE 13: drilling on member, no children, hide in list, and add child 
	internal _drilledAction _rule13(IARoot member)
	{
		// The member's entry is hidden along with every other position, then a fresh item and
		// children entry are added, so only these are emitted until _rule11 or a switch to EXPAND
		// undoes the hiding.
		_opEntry e = _positions.Find(member);

		if (e != null) 
		{
			e.Hide = true;
            _positions.HideAll();
			
			_opEntry p = new _opEntry(member , null , _opAction.item);
			_positions.Add(p);
			_opEntry k = new _opEntry(member , null , _opAction.children);
			_includes.Add(k);
			_positions.Add(k);

			return _drilledAction.expanded;
		}
		return _drilledAction.no_action;
	}


	// RULE 14: replace the 'parent' member with  drilled down   member
	internal _drilledAction _rule14(IARoot member)
	{
		// Example: positions hold P and P.children, and child C is drilled; P's entry and the
		// P.children include are removed, and C plus C.children take their place.
		IAMember m = ((IAMember) member).ParentMember;
		if (m != null)
		{
			_opEntry e = _positions.Find(m);
			if (e != null)
			{
				_positions.Remove(e);
				e = _includes.Find(m , _opAction.children);
				if (e != null)
				{
					_positions.Remove(e);
					_includes.Remove(e);
				}
				_opEntry p = new _opEntry(member , null , _opAction.item);
				_positions.Add(p);
				_opEntry k = new _opEntry(member , null , _opAction.children);
				_includes.Add(k);
				_positions.Add(k);

				return _drilledAction.expanded;
			}
		}

		return _drilledAction.no_action;
	}

	// RULE 15: remove all ascendants and replace with drilled down    member
	internal _drilledAction _rule15(IARoot member)
	{
		bool	rr = false;
		ArrayList	aa = ((IAMember) member).GetAscendants();

		// Removes at most one visible entry per ascendant; the rule applies only if at least one
		// was removed.
		foreach (IAMember a in aa) 
		{
			_opEntry p;
			if ( (p = _positions.Find(a , _opAction.any)) != null)
			{
				_positions.Remove(p);
				rr = true;
			}
		}

		if (rr )
		{
			_opEntry p = new _opEntry(member , null , _opAction.item);
			_positions.Add(p);
			_opEntry k = new _opEntry(member , null , _opAction.children);
			_includes.Add(k);
			_positions.Add(k);
			return _drilledAction.expanded;
		}
		return _drilledAction.no_action;
	}

	// LAST RESORT: ignoring the other rules, just drill to children and parent + element
	internal _drilledAction	_rule_P_last(IARoot member)
	{
		// Hides every current position. Both the item and the children entry go into includes,
		// which is what lets _rule11 find the item entry later.
		_positions.HideAll();

		_opEntry e = new _opEntry(member , null , _opAction.item);
		_includes.Add(e);
		_positions.Add(e);
		_opEntry k = new _opEntry(member , null , _opAction.children);
		_includes.Add(k);
		_positions.Add(k);
		return _drilledAction.expanded;
	}

       #endregion
             
       #region MemberSet MDX Generating Methods

	internal void	Generate_Set_MDX(IAEngineMDXGenerator m)
	{
			// Uses the generator's builder.
			Generate_Set_MDX(m.M);
	}

	internal void	Generate_Set_MDX(IA_MDXBuild m)
	{
		// A set counts as a tuple when flagged or when every position is a tuple entry.
		if ( this.Tuple)
		{
			Generate_Tuple_MDX(m);
		}
		else
		{
			_generate_Set_MDXString(m);
		}
	}

	internal void	_generate_Set_MDXString(IA_MDXBuild m)
	{
			// Nesting is {Distinct(Hierarchize(EXCEPT({positions}, {excludes}), POST))}, each
			// wrapper optional. Wrappers open in the order Distinct, Hierarchize, EXCEPT and close
			// in reverse, so each pair of open and close conditions must stay identical. Nothing
			// is written when the builder declines the outer clause.
			if (m._clause_start(null,"{","}"))
			{
				if (_includes.NeedsDistinct)
				    m._clause_start("Distinct" ,"(" ,")");

				if (_includes.NeedsHierarchize || _hierarchize) 
				  m._clause_start("Hierarchize" ,"(" ,")" ,",");

				if (_excludes.Count >0 )
				  m._clause_start("EXCEPT" ,"(" ,")" ,",");

				m._clause_start(null,"{","}" ,",");

				foreach (_opEntry p in _positions) 
				{
					// Hidden positions are skipped, but excludes are emitted without checking
					// Hide.
					if (p.Hide == true ) 
						continue;

					p.Generate_MDX(m);
					m._list_item();
				}
				m._clause_end();

				if ( _excludes.Count > 0)
				{
					m._list_item();
					m._clause_start(null,"{","}" ,",");
				foreach (_opEntry p in _excludes) 
					{
						p.Generate_MDX(m);
						m._list_item();
					}
					m._clause_end();
					m._list_item();
					m._clause_end();
				}

				if (_includes.NeedsHierarchize || _hierarchize) 
				{
					m._list_item() ; 
					if (_posthierarchize ) m._list_item("POST") ;
					m._clause_end();
				}

				if (_includes.NeedsDistinct)
					m._clause_end();

				m._clause_end();
				
			}
		}

	internal void	Generate_Tuple_MDX(IAEngineMDXGenerator m)
	{
		Generate_Tuple_MDX(m.M);
	}

	internal void Generate_Tuple_MDX(IA_MDXBuild m)
	{
		// When every entry is a tuple of member sets, the clause is opened with only null and ","
		// and no parentheses; otherwise the entries form one parenthesized, comma-separated tuple.
		if (ContainsOnlyTuples && ContainsMemberSets)
		{
			m._clause_start(null,",");
				foreach (_opEntry p in _positions)
				{
					p.Generate_MDX(m);
					m._list_item();
				}
			m._clause_end();
		}
		else if (m._clause_start(null,"(",")",","))
			{
				foreach (_opEntry p in _positions)
				{
					p.Generate_MDX(m);
					m._list_item();
				}
				m._clause_end();
			}
	}

       #endregion


       #region RECORDING MEMBER OP ACTIONS

	internal bool	_xmlload(IAXmlReader _xmlr , IAErrorBlock _errors)
	{
		// Entries are read separately per list, so an entry that was shared between positions and
		// includes becomes two objects. They remain field-equal, which lets Remove and RemoveEntry
		// still pair them. Add rebuilds the include counters from the loaded flags and drops
		// entries that failed to load.
		while (_xmlr._match("Posn"))
		{
			_positions.Add(_opEntry._xmlload(parent  , _xmlr , _errors));
		}
		while (_xmlr._match("Incl"))
		{
			_includes.Add(_opEntry._xmlload(parent  , _xmlr , _errors));
		}
		while (_xmlr._match("Excl"))
		{
			_excludes.Add(_opEntry._xmlload(parent  , _xmlr , _errors));
		}
		return true;
	}

	internal void	_xmlsave(IAXmlWriter _xmlw)
	{
			// Positions, includes and excludes are written in the order _xmlload expects.
			foreach (_opEntry p in _positions) 
			{
				_xmlw._node("Posn");
				p._xmlsave(_xmlw);
				_xmlw._end();
			}
			foreach (_opEntry p in _includes) 
			{
				_xmlw._node("Incl");
				p._xmlsave(_xmlw);
				_xmlw._end();
			}
			foreach (_opEntry p in _excludes) 
			{
				_xmlw._node("Excl");
				p._xmlsave(_xmlw);
				_xmlw._end();
			}

	}

	   #endregion
	
   /// <summary>
   /// Position order is the emitted order; include entries are also held here and hidden entries
   /// stay stored.
   /// </summary>
   private _opList		_positions; 
   private _opList		_excludes; 
   /// <summary>
   /// Drilled entries shared with positions; they also carry the counters that drive the
   /// Hierarchize and Distinct wrappers.
   /// </summary>
   private _opInclList		_includes;

   /// <summary>
   /// Set through the Hierarchize property; forces the Hierarchize wrapper whether or not any
   /// include entry asks for it.
   /// </summary>
   private bool	_hierarchize;
   private bool	_posthierarchize;
   private bool	_distinct;
   private  bool	setAsTuple;
}

}
