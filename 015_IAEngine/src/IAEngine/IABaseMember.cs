/*
 * Looks up cube members and member properties through the session's connection and cube
 * definition, and builds flattened member trees. Lookups return twelve-slot object arrays or feed
 * {name, value} pairs to a LoadDelegate. BuildMemberTree starts from one member and climbs through
 * its parents. At each step it loads the parent's children, splicing the existing node back in,
 * then adds the dimension's top-level members around the root. The result is flattened depth-first
 * into strings. Most failures are passed to __e; tMem's are rethrown to the caller.
 */
using System;
using ValmeVex.AdomdProxy;
using Microsoft.AnalysisServices.AdomdClient;
using System.Collections;
using System.Data;
using System.Reflection;

using c___ADOMD = ValmeVex.AdomdProxy;

using static IAEngine.IAReport;
using IAEngine.IAEngineEnum;

namespace IAEngine
{
	public class IABaseMember : IABaseMemberInterface
	{
		internal IABaseMember() { }
		internal IABaseMember(IABaseSession aSession) { }

		internal static void IABaseUserProperties(IABaseSession aSession, string aLevelName, string aName, IABase.LoadDelegate byMethod)
		{
			object[] callback = null;
			try
			{
				// The member is found by a filter on UniqueName equal to aName, and only e[0] is
				// used. Each property it returns is sent to byMethod as a two-element {Name,
				// Value} array. A level with no properties returns before any member query.
				c___ADOMD.BILevel l = (c___ADOMD.BILevel)aSession.cubeDef.GetSchemaObject(SchemaObjectType.ObjectTypeLevel, aLevelName);
				BILevelPropertyCollection p = l.LevelProperties;
				if (p.Count == 0)
					return;
				String[] props = new String[p.Count];
				for (int j = 0; j < p.Count; j++)
					props[j] = p[j].UniqueName;
				BIMemberFilter f = new c___ADOMD.BIMemberFilter(c___ADOMD.Utilities.GetADOMDTypeFromProvider(aSession.baseConnection.Provider), "UniqueName", aName);
				BIMemberFilter[] filter = { f };
				BIMemberCollection e = l.GetMembers(0, 1, props, filter);
				BIMember theM = e[0];
				theM.FetchAllProperties();
				foreach (BIMemberProperty c in theM.MemberProperties)
				{
					object[] uP = { c.Name, c.Value };
					callback = uP;
					byMethod(callback);
				}
			}
			catch (Exception ex)
			{
				object[] X = { ex, null, IAExceptionCodes.IA_TXT_EX_PROPS, "Base - properties", "Getting Property details", false };
				__e(X);
			}
		}

		/// <summary>
		/// A session argument that is not an IABaseSession gives false with a null array, with no
		/// lookup.
		/// </summary>
		public static Boolean FindMemberByName(object aSession, string aName, out object[] a)
		{
			IABaseSession s = aSession as IABaseSession;
			if (s == null) { a = null; return false; }
			return _FindMemberByName(s, null, null, null, aName, out a);
		}
		internal static Boolean FindMemberByName(IABaseSession aSession, string aName, out object[] a)
		{
			return _FindMemberByName(aSession, null, null, null, aName, out a);
		}
		internal static Boolean FindMemberByName(IABaseSession aSession, string aDimName, string aName, out object[] a)
		{
			return _FindMemberByName(aSession, aDimName == "" ? null : aDimName, null, null, aName, out a);
		}
		/// <summary>
		/// aDimName is passed through unchanged here. Only aHierName, and aLevelName in the next
		/// overload, have "" turned into null, which leaves that restriction open.
		/// </summary>
		internal static Boolean FindMemberByName(IABaseSession aSession, string aDimName, string aHierName, string aName, out object[] a)
		{
			return _FindMemberByName(aSession, aDimName, aHierName == "" ? null : aHierName, null, aName, out a);
		}
		internal static Boolean FindMemberByName(IABaseSession aSession, string aDimName, string aHierName, string aLevelName, string aName, out object[] a)
		{
			return _FindMemberByName(aSession, aDimName, aHierName == "" ? null : aHierName, aLevelName == "" ? null : aLevelName, aName, out a);
		}
		internal static Boolean _FindMemberByName(IABaseSession aSession, string aDimName, string aHierName, string aLevelName, string aMemberName, out object[] aa)
		{
			BIConnection c = null;
			try
			{

				c = aSession.baseConnection.getConnection(aSession.SessionID);
				// Slots follow the members rowset restrictions: catalog, schema, cube, dimension,
				// hierarchy, level, level number, member name, member unique name, caption, type,
				// tree operation. A bracketed name goes in the unique-name slot and any other name
				// in the name slot.
				DataSet dSet = c.GetSchemaDataSet(AdomdSchemaGuid.Members,
									new object[] { null, null, aSession.cubeName, aDimName, aHierName, aLevelName,
						null,
												aMemberName == null ? null : ( aMemberName.StartsWith("[") ? null : aMemberName) ,
												aMemberName == null ? null : ( aMemberName.StartsWith("[") ? aMemberName : null) , null, null,
												(int)IABaseMembers.IA_TREEOPS.IA_TO_SELF
												});
				DataTable tbl = dSet.Tables[0];
				// Only the first matching row is used, and its columns are copied in a fixed order
				// that callers index by position.
				if (tbl.Rows.Count > 0)
				{
					DataRow r = tbl.Rows[0];
					Object[] vr = {  r["MEMBER_NAME"],
															  r["MEMBER_CAPTION"],
															  r["MEMBER_UNIQUE_NAME"],
															  r["DESCRIPTION"],
															  r["LEVEL_NUMBER"],
															  r["MEMBER_TYPE"],
															  r["PARENT_UNIQUE_NAME"],
															  r["PARENT_COUNT"],
															  r["LEVEL_UNIQUE_NAME"],
															  r["HIERARCHY_UNIQUE_NAME"],
															  r["DIMENSION_UNIQUE_NAME"],
															  r["CHILDREN_CARDINALITY"]
														 };
					aa = vr;
					return true;
				}
				dSet.Dispose();
			}
			catch (Exception ex)
			{
				Object[] X = { ex, null, IAExceptionCodes.IA_TXT_EX_MEMBS, "Base - members", "Getting member by name", false };
				__e(X);
			}
			// Reached when no row matches or the lookup failed; both give false with a null array.
			aa = null;
			return false;
		}

		internal static void Debug(IABaseSession aSession)
		{}

		internal static Boolean FindSchemaMemberByName(IABaseSession aSession, string aName, out object[] a)
		{
			try
			{
				BICubeDef c = aSession.cubeDef;
				// Resolves the member from the cached cube definition instead of the rowset.
				BIMember m = (BIMember)c.GetSchemaObject(SchemaObjectType.ObjectTypeMember, aName);
				a = null;
				if (m != null)
				{
					String pm = null;
					try
					{
						// A member with no parent can fail here. That error is swallowed and slot
						// 6 stays null.
						pm = m.Parent.UniqueName;
					}
					catch { }
					// Same slot order as _FindMemberByName, except slot 4 holds LevelDepth, slot 7
					// is fixed at 1, slot 8 holds LevelName, and the last three slots are null.
					Object[] vr = { m.Name,
															  m.Caption,
															  m.UniqueName,
															  m.Description,
															  m.LevelDepth,
															  m.Type,
															  pm,
															 1,
															  m.LevelName,
															  null,
															  null,
															  null
														 };
					a = vr;
				}
				return a != null;
			}
			catch (Exception ex)
			{
				Object[] X = { ex, null, IAExceptionCodes.IA_TXT_EX_MEMBS, "Base - members", "Getting Schema member by name", false };
				__e(X);
				a = null;
				return false;
			}
		}



		/// <summary>
		/// Node of a doubly linked sibling list (Next/Last) whose ChildList points at the first
		/// node of its own child list. Nodes are built from members rowset rows.
		/// </summary>
		internal class _treeMember
		{
			private String _name;
			private String _parent;
			private String _caption;
			private Boolean _children;
			private Boolean _expand;
			private _treeMember _childlist;
			private _treeMember _next;
			private _treeMember _last;
			internal _treeMember(String aName, String aCaption, String aParent)
			{
				_name = aName;
				_caption = aCaption;
				// An empty parent becomes null. A DBNull PARENT_UNIQUE_NAME converts to "" through
				// ToString, so top members end with Parent null, and BuildMemberTree's climb stops
				// there.
				_parent = (aParent != null && aParent.Length > 0) ? aParent : null;
				_children = false;
				_childlist = null;
				_expand = false;
			}
			internal String Name { get { return _name; } }
			internal String Parent { get { return _parent; } }
			internal String Caption { get { return _caption; } }
			internal Boolean HasChildren
			{
				get { return _children; }
				set { _children = value; }
			}
			internal Boolean Expand
			{
				get { return _expand; }
				set { _expand = value; }
			}
			internal _treeMember Next
			{
				get { return _next; }
				set { _next = value; }
			}
			internal _treeMember Last
			{
				get { return _last; }
				set { _last = value; }
			}
			internal _treeMember ChildList
			{
				get { return _childlist; }
				set { _childlist = value; }
			}
			/// <summary>
			/// Inserts t directly after this node and repairs the back link of the old successor.
			/// </summary>
			internal void LinkOn(_treeMember t)
			{
				if (t != null)
				{
					t.Last = this;
					t.Next = _next;
					if (t.Next != null)
						t.Next.Last = t;
					_next = t;
				}
			}
			internal void LinkBefore(_treeMember t)
			{
				if (t != null)
				{
					t.Next = this;
					t.Last = _last;
					if (t.Last != null)
						t.Last.Next = t;
					_last = t;
				}
			}
			/// <summary>
			/// Counts this node, every later sibling and all their descendants. For example, a with
			/// children b and c, followed by sibling d, gives 2 + 1 + 1 = 4.
			/// </summary>
			internal int Count
			{
				get
				{
					int n = 0;
					for (_treeMember t = this; t != null; t = t.Next)
					{
						if (t.ChildList != null)
							n += t.ChildList.Count;
						n++;
					}
					return n;
				}
			}

			private static String  s01 = new String((Char)0x01, 1);
			/// <summary>
			/// Emits name, caption, parent and a marker joined by s01. The marker is "-" for
			/// expanded nodes with children, "+" for collapsed ones and " " for leaves. The
			/// children are written right after their parent, which gives depth-first pre-order.
			/// </summary>
			private void _treeTo(ArrayList a)
			{
				String s = _name;
				s += s01 +_caption;
				s += s01 +_parent;
				s += s01 ;
				if (_children && _expand)
					s += "-";
				else if (_children)
					s += "+";
				else
					s += " ";
				a.Add(s);
				if (_childlist != null)
					_childlist.treeTo(a);
			}

			internal void treeTo(ArrayList a)
			{
				for (_treeMember t = this; t != null; t = t.Next)
					t._treeTo(a);
			}

			/// <summary>
			/// Scans only from this node forward through Next.
			/// </summary>
			internal Boolean contains(String aName)
			{
				for (_treeMember t = this; t != null; t = t.Next)
					if (t.Name == aName)
						return true;
				return false;
			}

			/// <summary>
			/// Loads level-0 members of the dimension (level-number slot 0) in rowset order. Rows
			/// whose unique name is already in the list are skipped. When a row matches onChild,
			/// that node and its built subtree are reused in place of a new one. The head is
			/// returned; with no rows, or on failure, onChild itself comes back.
			/// </summary>
			internal static _treeMember LinkOnTop(IABaseSession aSession, string aDimName, _treeMember onChild)
			{
				int mask = (int)IABaseMembers.IA_TREEOPS.IA_TO_SELF;
				BIConnection c = null;
				try
				{
					c = aSession.baseConnection.getConnection(aSession.SessionID);
					DataSet dSet = c.GetSchemaDataSet(AdomdSchemaGuid.Members,
										new object[] { null, null, aSession.cubeName, aDimName,
							null, null,
							0,
							null, null, null, null,
							mask
							});
					DataTable tbl = dSet.Tables[0];
					_treeMember first = null;
					_treeMember last = first;
					for (int i = 0; i < tbl.Rows.Count; i++)
					{
						DataRow r = tbl.Rows[i];
						string thisMemName = r["MEMBER_UNIQUE_NAME"].ToString();
						if (first != null && first.contains(thisMemName))
							continue;

						_treeMember t;
						if (onChild != null && thisMemName == onChild.Name)
						{
							t = onChild;
							onChild = null;
						}
						else
						{
							t = new _treeMember(r["MEMBER_UNIQUE_NAME"].ToString(),
																	  r["MEMBER_CAPTION"].ToString(),
																	  r["PARENT_UNIQUE_NAME"].ToString());
							Object ccv = r["CHILDREN_CARDINALITY"];
							t.HasChildren = Convert.ToInt32(ccv) > 0;
						}
						if (first == null)
							first = t;
						else if (last != null)
							last.LinkOn(t);
						last = t;
					}
					dSet.Dispose();
					return first == null ? onChild : first;
				}
				catch (Exception ex)
				{
					object[] X = { ex, null, IAExceptionCodes.IA_TXT_EX_MEMBS, "Base - member", "Building member tree", true };
					__e(X);
				}

				return onChild;
			}

			/// <summary>
			/// Loads the children of this member by putting its unique name in the unique-name slot
			/// with the IA_TO_CHILDREN tree operation. The children are appended in rowset order,
			/// and ChildList is set to the first. A child matching onChild reuses that node, which
			/// keeps the subtree built below it.
			/// </summary>
			internal void LinkOnChildren(IABaseSession aSession, string aDimName, _treeMember onChild)
			{
				int mask = (int)IABaseMembers.IA_TREEOPS.IA_TO_CHILDREN;
				BIConnection c = null;
				try
				{
					c = aSession.baseConnection.getConnection(aSession.SessionID);
					DataSet dSet = c.GetSchemaDataSet(AdomdSchemaGuid.Members,
										new object[] { null, null, aSession.cubeName, aDimName,
									null, null,
									null,
									null,
									_name,
									null, null,
									mask
										});
					DataTable tbl = dSet.Tables[0];
					_treeMember last = null;
					for (int i = 0; i < tbl.Rows.Count; i++)
					{
						DataRow r = tbl.Rows[i];
						_treeMember t;
						if (onChild != null && r["MEMBER_UNIQUE_NAME"].ToString() == onChild.Name)
							t = onChild;
						else
						{
							t = new _treeMember(r["MEMBER_UNIQUE_NAME"].ToString(),
																	  r["MEMBER_CAPTION"].ToString(),
																	  r["PARENT_UNIQUE_NAME"].ToString());
							Object ccv = r["CHILDREN_CARDINALITY"];
							t.HasChildren = Convert.ToInt32(ccv) > 0;
						}
						if (last != null)
							last.LinkOn(t);
						if (ChildList == null)
							ChildList = t;
						last = t;
					}
					dSet.Dispose();
				}
				catch (Exception ex)
				{
					object[] X = { ex, null, IAExceptionCodes.IA_TXT_EX_MEMBS, "Base - member", "Building member tree", true };
					__e(X);
				}
			}

		}
		/// <summary>
		/// Returns a node for the first row matching aName, or null when nothing matches. Failures
		/// are rethrown rather than passed to __e.
		/// </summary>
		private static _treeMember tMem(IABaseSession aSession, string aDimName, string aName)
		{
			int mask = (int)IABaseMembers.IA_TREEOPS.IA_TO_SELF;
			BIConnection c = null;
			try
			{
				c = aSession.baseConnection.getConnection(aSession.SessionID);
				DataSet dSet = c.GetSchemaDataSet(AdomdSchemaGuid.Members,
						new object[] {
						null, null, aSession.cubeName, aDimName,
						null, null,
						null,
						aName == null ? null : ( aName.StartsWith("[") ? null : aName) ,
						aName == null ? null : ( aName.StartsWith("[") ? aName : null) ,
						null, null, mask});
				DataTable tbl = dSet.Tables[0];
				if (tbl.Rows.Count > 0)
				{
					DataRow r = tbl.Rows[0];
					_treeMember t = new _treeMember(r["MEMBER_UNIQUE_NAME"].ToString(),
			 r["MEMBER_CAPTION"].ToString(),
			  r["PARENT_UNIQUE_NAME"].ToString());
					Object ccv = r["CHILDREN_CARDINALITY"];
					t.HasChildren = Convert.ToInt32(ccv) > 0;

					dSet.Dispose();
					return t;
				}
				dSet.Dispose();
			}
			catch (Exception ex)
			{ throw ex; }

			return null;
		}
		/// <summary>
		/// Example: for member B with parent A, where A is top-level, tMem gives B. Then A is
		/// fetched, marked expanded, and its children are loaded with B spliced in. A has no
		/// parent, so the climb stops, and LinkOnTop places A among the top members. The output
		/// lists the top members, with A's children, B included, right after A. An unknown member
		/// gives null.
		/// </summary>
		internal static string[] BuildMemberTree(IABaseSession aSession, string aDimName, string aName)
		{
			_treeMember m = tMem(aSession, aDimName, aName);
			if (m != null)
			{
				while (m.Parent != null)
				{
					_treeMember p = tMem(aSession, aDimName, m.Parent);
					// Expand makes this ancestor render with "-" so its loaded children appear
					// expanded.
					p.Expand = true;
					p.LinkOnChildren(aSession, aDimName, m);
					m = p;
				}
				m = _treeMember.LinkOnTop(aSession, aDimName, m);
				ArrayList aa = new ArrayList();
				m.treeTo(aa);
				return (string[])aa.ToArray(typeof(string));
			}
			return null;
		}

		/// <summary>
		/// Returns the flattened direct children of the member, or null when it has none or when
		/// tMem finds no such member.
		/// </summary>
		internal static string[] BuildChildMemberBranch(IABaseSession aSession, string aDimName, string aName)
		{
			_treeMember m = tMem(aSession, aDimName, aName);
			if (m == null)
				return null;
			// With null onChild every child is a new collapsed node. Flattening starts at
			// ChildList, so the member itself is left out.
			m.LinkOnChildren(aSession, aDimName, null);
			if (m.ChildList != null)
			{
				ArrayList aa = new ArrayList();
				m.ChildList.treeTo(aa);
				return (string[])aa.ToArray(typeof(string));
			}
			return null;
		}
	}
}
