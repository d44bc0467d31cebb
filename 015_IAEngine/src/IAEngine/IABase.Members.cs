/*
 * Looks up members of an Analysis Services cube: children, matches by property value or name
 * pattern, property values, counts, calculated members, ascendants, parents, and hierarchy and
 * level names. Most static methods build an MDX string against aSession.cubeName, run it through a
 * new IABaseCommand with executeSchemaMDX, and either return what the command reads back or let
 * its _load helpers pass each member to the caller's LoadDelegate. Failures go to IAReport.__e,
 * and the method then returns null, 0, an empty list or false. GetCalcMembersBySchema and the
 * constructors instead read the Members schema rowset from a session connection. Paging comes from
 * sub_from and sub_count: -1 means all rows, and any other value wraps the set in SUBSET.
 */
using System;

using System.Text;

using System.Data;
using Microsoft.AnalysisServices.AdomdClient;
using Adomd = Microsoft.AnalysisServices.AdomdClient;

using Adomd13Proxy = ValmeVex.AdomdProxy;

namespace IAEngine
{
	using IAEngineEnum;
	using global::IAEngine.IAUserSession;

	internal class IABaseMembers : IABaseMembersInterface
	{
		#region members_private

		/// <summary>
		/// Doubles single quotes so a name can sit inside the single-quoted expression of a WITH
		/// MEMBER ... AS '...' definition. For example, [Store].[O'Neil] becomes [Store].[O''Neil].
		/// A null name throws a NullReferenceException.
		/// </summary>
		static string _Name_(string aName)
		{
			return aName.Replace("'", "''");
		}

		/// <summary>
		/// Doubles double quotes so a value can sit inside an MDX double-quoted string literal. For
		/// example, 12"x becomes 12""x. A null value is returned as null.
		/// </summary>
		static string _Str_(string aValue)
		{
			return aValue == null ? null : aValue.Replace("\"", "\"\"");
		}

		#endregion

		#region members_internal
		#region search_children
		/// <summary>
		/// Loads the children of member aName through byMethod. On an unpaged call (-1) or the
		/// first page (0), it first loads only the calculated children, as formula members. It then
		/// loads the regular children, paged when sub_from is 0 or above. Each query has its own
		/// try, so a failed calculated pass does not stop the regular pass.
		/// </summary>
		internal static void GetChildren(IABaseSession aSession, string aDimName, string aName, int sub_from, int sub_count, IABase.LoadDelegate byMethod)
		{
			string mdx;
			// Later pages (sub_from > 0) skip the calculated pass, so calculated children arrive
			// only ahead of the first page.
			if (sub_from <= 0)
			{
					mdx = "SELECT ";
					// ADDCALCULATEDMEMBERS adds calculated children to the set, and EXCEPT then
					// removes the regular ones, leaving only calculated children.
					mdx += "EXCEPT(ADDCALCULATEDMEMBERS({";
					mdx += aName;
					mdx += ".CHILDREN}), {";
					mdx += aName;
					mdx += ".CHILDREN})";
					mdx += " ON COLUMNS FROM ";
					mdx += "[" + aSession.cubeName + "]";
				try
				{
					IABaseCommand command = new IABaseCommand(aSession);
					if (command.executeSchemaMDX(aDimName, mdx))
						command._loadMembersOnColumn(-1, aDimName, IAMemberTypes.MDMEMBER_TYPE_FORMULA, byMethod);
					command.Close();
				}
				catch (Exception e)
				{
					IAReport.__e(new object[] { e, null, IAExceptionCodes.IA_TXT_EX_MEMBS, "Base - member", "Schema discover children by MDX Query", true });
				}
			}
			mdx = "SELECT ";
			// With sub_from = 20 and sub_count = 10, the set becomes SUBSET ({X.CHILDREN},20,10),
			// so it starts at zero-based position 20 and holds up to 10 members.
			if (sub_from > -1)
				mdx += "SUBSET (";
			mdx += "{";
			mdx += aName;
			mdx += ".CHILDREN}";
			if (sub_from > -1)
				mdx += "," + sub_from + "," + sub_count + ") ";
			mdx += " ON COLUMNS FROM ";
			mdx += "[" + aSession.cubeName + "]";
			try
			{
				IABaseCommand command = new IABaseCommand(aSession);
				if (command.executeSchemaMDX(aDimName, mdx))
					command._loadMembersOnColumn(-1, aDimName, IAMemberTypes.MDMEMBER_TYPE_REGULAR, byMethod);
				command.Close();
			}
			catch (Exception e)
			{
				IAReport.__e(new object[] { e, null, IAExceptionCodes.IA_TXT_EX_MEMBS, "Base - member", "Schema discover children by MDX Query", true });
			}
		}
		#endregion

		#region search_properties
		/// <summary>
		/// Loads the members of aLevelName whose property aPropName equals aPropValue. Members go
		/// on rows, with the default measure on columns, and _loadMembersOnRow reads them. Both
		/// attempts below share one command, which is closed once at the end.
		/// </summary>
		internal static void LoadMembersByProperty(IABaseSession aSession, string aDimName, string aHirName, string aLevelName, string aPropName, string aPropValue, int sub_from, int sub_count, IABase.LoadDelegate byMethod)
		{
			StringBuilder mdx = new StringBuilder("SELECT ");
			if (sub_from > -1)
				mdx.Append("SUBSET({");
			else
				mdx.Append("{");

			mdx.Append("FILTER({");
			mdx.Append(aLevelName);
			mdx.Append(".MEMBERS},");
			mdx.Append(aHirName);
			mdx.Append(".CURRENTMEMBER.PROPERTIES(\"");
			mdx.Append(aPropName);
			mdx.Append("\")=\"");
			// Only the value is escaped. The property name and the level and hierarchy names are
			// inserted as given.
			mdx.Append(_Str_(aPropValue));
			mdx.Append("\")}");
			if (sub_from > -1)
				mdx.Append("," + sub_from + "," + sub_count + ") ");
			mdx.Append(" ON ROWS, ");
			mdx.Append("{[Measures].DefaultMember} ON COLUMNS ");
			mdx.Append("FROM [");
			mdx.Append(aSession.cubeName);
			mdx.Append("]");

			try
			{
				IABaseCommand command = new IABaseCommand(aSession);
				if (command.executeSchemaMDX(aDimName, mdx.ToString()))
					command._loadMembersOnRow(-1, aDimName, IAMemberTypes.MDMEMBER_TYPE_REGULAR, byMethod);
				else
				{

					// issue with multiple members in same dimension matching

					mdx = new StringBuilder("SELECT ");
					// This second query is the same except that CURRENTMEMBER is taken from the
					// dimension name instead of the hierarchy name. It runs only when the
					// hierarchy-based query did not execute.
					if (sub_from > -1)
						mdx.Append("SUBSET({");
					else
						mdx.Append("{");

					mdx.Append("FILTER({");
					mdx.Append(aLevelName);
					mdx.Append(".MEMBERS},");
					mdx.Append(aDimName);
					mdx.Append(".CURRENTMEMBER.PROPERTIES(\"");
					mdx.Append(aPropName);
					mdx.Append("\")=\"");
					mdx.Append(_Str_(aPropValue));
					mdx.Append("\")}");
					if (sub_from > -1)
						mdx.Append("," + sub_from + "," + sub_count + ") ");
					mdx.Append(" ON ROWS, ");
					mdx.Append("{[Measures].DefaultMember} ON COLUMNS ");
					mdx.Append("FROM [");
					mdx.Append(aSession.cubeName);
					mdx.Append("]");

					if (command.executeSchemaMDX(aDimName, mdx.ToString()))
						command._loadMembersOnRow(-1, aDimName, IAMemberTypes.MDMEMBER_TYPE_REGULAR, byMethod);
					

				}

				command.Close();
			}
			catch (Exception e)
			{
				IAReport.__e(new object[] { e, null, IAExceptionCodes.IA_TXT_EX_MEMBS, "Base - member", "Schema find members by property value by MDX Query", true });
			}
		}

		/// <summary>
		/// Returns the distinct values of property aPropName across the members of aLevelName, or
		/// null when neither query runs or an error is raised. A temporary measure
		/// [Measures].[__p__] evaluates the property for each row member.
		/// _getDistinctStringsOnColumn then collapses the results into unique strings.
		/// </summary>
		internal static string[] PropertyValues(IABaseSession aSession, string aDimName, string aHirName, string aLevelName, string aPropName, int sub_from, int sub_count)
		{
			StringBuilder mdx;
			string aPropMember = "[Measures].[__p__]";

				// try hier CURRENT properties
			mdx = new StringBuilder("WITH MEMBER ");
			mdx.Append(aPropMember);
			mdx.Append(" AS '");
			// The hierarchy name is escaped with _Name_ because it sits inside the single-quoted
			// AS expression. The level name is outside the quotes and goes in as given.
			mdx.Append(_Name_(aHirName));
			mdx.Append(".CurrentMember.Properties(\"");
			mdx.Append(aPropName);
			mdx.Append("\")' ");
			mdx.Append("SELECT {");
			mdx.Append(aPropMember);
			mdx.Append("} ON COLUMNS, ");
			if (sub_from > -1)
				mdx.Append("SUBSET({");
			else
				mdx.Append("{");
			mdx.Append(aLevelName);
			mdx.Append(".Members}");
			if (sub_from > -1)
				mdx.Append("," + sub_from + "," + sub_count + ") ");
			mdx.Append(" ON ROWS FROM [");
			mdx.Append(aSession.cubeName);
			mdx.Append("]");

			IABaseCommand command = null;
			try
			{
				command = new IABaseCommand(aSession);
				// Returning from inside try still runs the finally block, so the command is closed
				// on every path once it has been created.
				if (command.executeSchemaMDX(aDimName, mdx.ToString()))
					return command._getDistinctStringsOnColumn();
				else
				{

						// try dim CURRENT properties
					mdx = new StringBuilder("WITH MEMBER ");
					mdx.Append(aPropMember);
					mdx.Append(" AS '");
					mdx.Append(_Name_(aDimName));
					mdx.Append(".CurrentMember.Properties(\"");
					mdx.Append(aPropName);
					mdx.Append("\")' ");
					mdx.Append("SELECT {");
					mdx.Append(aPropMember);
					mdx.Append("} ON COLUMNS, ");
					if (sub_from > -1)
						mdx.Append("SUBSET({");
					else
						mdx.Append("{");
					mdx.Append(aLevelName);
					mdx.Append(".Members}");
					if (sub_from > -1)
						mdx.Append("," + sub_from + "," + sub_count + ") ");
					mdx.Append(" ON ROWS FROM [");
					mdx.Append(aSession.cubeName);
					mdx.Append("]");

					if (command.executeSchemaMDX(aDimName, mdx.ToString()))
						return command._getDistinctStringsOnColumn();
					
				}
			}
			catch (Exception e)
			{
				IAReport.__e(new object[] { e, null, IAExceptionCodes.IA_TXT_EX_MEMBS, "Base - member", "Schema discover property values by MDX Query", false });
			}
			finally
			{
				if (command != null)
					command.Close();
			}
			return null;
		}

		/// <summary>
		/// Reads one dimension property of a single member, for example EXPRESSION or MEMBER_TYPE,
		/// through executeMDX instead of executeSchemaMDX. The MDX is written to IADebug only when
		/// it executes. The result is the value from _getPropertyOnColumn, or null on failure.
		/// </summary>
		internal static object GetMemberProperties(IABaseSession aSession, string aMemberName, string aPropName)
		{
			string mdx;

			mdx = "SELECT ";
			mdx += "{";
			mdx += aMemberName;
			mdx += "}";
			mdx += " DIMENSION PROPERTIES ";
			mdx += aPropName;
			mdx += " ON COLUMNS FROM ";
			mdx += "[" + aSession.cubeName + "]";

			IABaseCommand command = null;
			try
			{
				command = new IABaseCommand(aSession);
				string cellSet;
				if (command.executeMDX(true, mdx, out cellSet))
                {
					IADebug.WriteMDXSchema(mdx);
					return command._getPropertyOnColumn();
                }
			}
			catch (Exception e)
			{
				IAReport.__e(new object[] { e, null, IAExceptionCodes.IA_TXT_EX_MEMBS, "Base - member", "Schema discover properties by MDX Query", true });
			}
			finally
			{
				if (command != null)
					command.Close();
			}
			return null;
		}
		#endregion

		#region search_members_by_mdx
		/// <summary>
		/// Takes the first piece that _IABracketNameRx.Split gives for the unique name as the
		/// dimension name, and passes no hierarchy.
		/// </summary>
		internal static object[] GetMember(IABaseSession aSession, string aMemberName)
		{
			string[] words = IABaseCommand._IABracketNameRx.Split(aMemberName);
			return GetMember(aSession, words[0], null, aMemberName);
		}

		/// <summary>
		/// Selects the one member on columns and returns its fields as read by _getMemberOnColumn.
		/// Returns null when the query does not execute or throws.
		/// </summary>
		internal static object[] GetMember(IABaseSession aSession, string aDimName, string aHierName, string aMemberName)
		{
			string mdx;

			mdx = "SELECT ";
			mdx += "{";
			mdx += aMemberName;
			mdx += "}";
			mdx += " ON COLUMNS FROM ";
			mdx += "[" + aSession.cubeName + "]";

			IABaseCommand command = null;
			try
			{
				command = new IABaseCommand(aSession);
				if (command.executeSchemaMDX(aDimName, mdx))
					return command._getMemberOnColumn(aDimName);
			}
			catch (Exception e)
			{
				IAReport.__e(new object[] { e, null, IAExceptionCodes.IA_TXT_EX_MEMBS, "Base - member", "Schema discover children by MDX Query", true });
			}
			finally
			{
				if (command != null)
					command.Close();
			}
			return null;
		}

		/// <summary>
		/// Calls byMethod at most once, and only when GetMember found the member.
		/// </summary>
		internal static void LookupMember(IABaseSession aSession, string aDimName, string aHierName, string aMemberName, IABase.LoadDelegate byMethod)
		{
			object[] member;

			member = GetMember(aSession, aDimName, aHierName, aMemberName);
			
			if (member != null)
				byMethod(member);
		}

		/// <summary>
		/// Same as GetMember, except that it selects the member's FIRSTCHILD.
		/// </summary>
		internal static object[] GetFirstChild(IABaseSession aSession, string aDimName, string aMemberName)
		{
			string mdx;

			mdx = "SELECT ";
			mdx += "{";
			mdx += aMemberName;
			mdx += ".FIRSTCHILD}";
			mdx += " ON COLUMNS FROM ";
			mdx += "[" + aSession.cubeName + "]";

			IABaseCommand command = null;
			try
			{
				command = new IABaseCommand(aSession);
				if (command.executeSchemaMDX(aDimName, mdx))
					return command._getMemberOnColumn(aDimName);
			}
			catch (Exception e)
			{
				IAReport.__e(new object[] { e, null, IAExceptionCodes.IA_TXT_EX_MEMBS, "Base - member", "Schema discover first child by MDX Query", true });
			}
			finally
			{
				if (command != null)
					command.Close();
			}
			return null;
		}

		/// <summary>
		/// Finds members of aDimName whose names match a '*' wildcard pattern. The server filters
		/// on one literal piece of the pattern with INSTR, and the command helpers check the full
		/// pattern against that narrowed set. sub_from is passed by ref and moves forward as pages
		/// are read. total_count is filled only when sub_from is 0 and is 0 otherwise. Returns
		/// false when a query fails or throws.
		/// </summary>
		internal static bool FindMembersByPattern(IABaseSession aSession, string aDimName, ref int sub_from, int sub_count, out int total_count, string aPattern, bool IgnoreCase, IABase.LoadDelegate byMethod)
		{
			int nloaded = 0;

			// Lowercasing here matches the LCASE applied to member names in the query.
			if (IgnoreCase)
				aPattern = aPattern.ToLower();

			string mdx;
			char[] charSep = { '*' };
			// words keeps the empty pieces from leading or trailing stars, and the command helpers
			// get it for the full match. For example, "*ab*cde*" gives "", "ab", "cde", "".
			string[] words = aPattern.Split(charSep);
			string word2 = aPattern.Trim(charSep);
			string[] word3 = word2.Split(charSep);
			word2 = "";

			// Picks the longest literal piece as the INSTR filter. For "*ab*cde*", the trimmed
			// "ab*cde" splits into "ab" and "cde", so word2 is "cde". On a tie, the strict > keeps
			// the earlier piece.
			for (int i = 0; i < word3.Length; i++)
			{
				if (word3[i].Length > word2.Length)
					word2 = word3[i];
			}

				// count the total
			total_count = 0;
			// The total is counted only for the first page. It is the number of INSTR candidates
			// that also pass the full wildcard check in _countMatchingMembersOnColumn.
			if (sub_from == 0)
			{
				mdx = "SELECT ";
				mdx += "FILTER(";
				mdx += aDimName;
				mdx += ".MEMBERS,";
				mdx += "INSTR(";
				if (IgnoreCase)
					mdx += "LCASE(";
				mdx += aDimName;
				mdx += ".CURRENTMEMBER.NAME";
				if (IgnoreCase)
					mdx += ")";
				mdx += ",\"";
				mdx += _Str_(word2);
				mdx += "\") <> 0)";
				mdx += " ON COLUMNS FROM ";
				mdx += "[" + aSession.cubeName + "]";

				IABaseCommand command = null;
				try
				{
					command = new IABaseCommand(aSession);
					if (command.executeSchemaMDX(aDimName, mdx))
						total_count = command._countMatchingMembersOnColumn(words, IgnoreCase);
					else
						return false;
				}
				catch (Exception e)
				{
					IAReport.__e(new object[] { e, null, IAExceptionCodes.IA_TXT_EX_MEMBS, "Base - member", "Searching by MDX Query", true });
					return false;
				}
				finally
				{
					if (command != null)
						command.Close();
				}
			}

			// Unpaged calls make one pass. Paged calls repeat until sub_count matches are loaded
			// or a pass loads none, because the server-side INSTR filter can return candidates the
			// full pattern rejects.
			while (sub_from == -1 || nloaded < sub_count)
			{
				mdx = "SELECT ";
				if (sub_from > -1)
					mdx += "SUBSET (";
				mdx += "FILTER(";
				mdx += aDimName;
				mdx += ".MEMBERS,";
				mdx += "INSTR(";
				if (IgnoreCase)
					mdx += "LCASE(";
				mdx += aDimName;
				mdx += ".CURRENTMEMBER.NAME";
				if (IgnoreCase)
					mdx += ")";
				mdx += ",\"";
				mdx += _Str_(word2);
				mdx += "\") <> 0)";
				if (sub_from > -1)
					mdx += "," + sub_from + "," + sub_count + ") ";
				mdx += " ON COLUMNS FROM ";
				mdx += "[" + aSession.cubeName + "]";

				IABaseCommand comm = null;
				try
				{
					comm = new IABaseCommand(aSession);
					if (comm.executeSchemaMDX(aDimName, mdx))
					{
						// Each pass reads a window of sub_count candidates but loads only the
						// matches still wanted (sub_count - nloaded).
						int n = comm._loadMatchingMembersOnColumn(sub_count - nloaded, words, IgnoreCase, aDimName, byMethod);
						if (n == 0 || sub_from == -1)
							return true;
						// sub_from grows by the number of matches still wanted at the start of the
						// pass, so it must be updated before nloaded. Starting from 0 with
						// sub_count 10, the first pass moves sub_from to 10 whatever n is.
						sub_from += (sub_count - nloaded);
						nloaded += n;
					}
					else
						return false;
				}
				catch (Exception e)
				{
					IAReport.__e(new object[] { e, null, IAExceptionCodes.IA_TXT_EX_MEMBS, "Base - member", "Searching by MDX Query", true });
					return false;
				}
				finally
				{
					if (comm != null)
						comm.Close();
				}
			}
			return true;
		}

		#endregion

		#region members_details
		/// <summary>
		/// Counts the children of aName with a temporary measure holding COUNT(aName.CHILDREN). The
		/// name is escaped because it sits inside the quoted expression. Returns 0 on failure,
		/// which looks the same as a member with no children.
		/// </summary>
		internal static int GetChildCount(IABaseSession aSession, string aDimName, string aName)
		{
			string aCountMember = "[Measures].[__x__]";
			string mdx;

			mdx = "WITH MEMBER ";
			mdx += aCountMember;
			mdx += " AS 'COUNT(";
			mdx += _Name_(aName);
			mdx += ".CHILDREN)' SELECT {";
			mdx += aCountMember;
			mdx += "} ON COLUMNS FROM ";
			mdx += "[" + aSession.cubeName + "]";

			IABaseCommand command = null;
			try
			{
				command = new IABaseCommand(aSession);
				if (command.executeSchemaMDX(aDimName, mdx))
					return command._getIntValueOnColumn();
			}
			catch (Exception e)
			{
				IAReport.__e(new object[] { e, null, IAExceptionCodes.IA_TXT_EX_MEMBS, "Base - member", "Schema discover children count by MDX Query", true });
			}
			finally
			{
				if (command != null)
					command.Close();
			}
			return 0;
		}

		/// <summary>
		/// Counts descendants of aName through a temporary measure. With a level name it counts
		/// DESCENDANTS(m, level, SELF), which are the descendants on that level. Without one it
		/// uses DESCENDANTS(m, 0, AFTER), which covers every level below the member. Returns 0 on
		/// failure.
		/// </summary>
		internal static int GetDescCount(IABaseSession aSession, string aDimName, string aLevelName, string aName)
		{
			string aCountMember = "[Measures].[__x__]";
			string mdx;

			mdx = "WITH MEMBER ";
			mdx += aCountMember;
			mdx += " AS 'COUNT(DESCENDANTS(";
			mdx += _Name_(aName);
			mdx += (aLevelName != null ? ("," + aLevelName + ",SELF") : ",0, AFTER");
			mdx += "))' SELECT {";
			mdx += aCountMember;
			mdx += "} ON COLUMNS FROM ";
			mdx += "[" + aSession.cubeName + "]";

			IABaseCommand command = null;
			try
			{
				command = new IABaseCommand(aSession);
				if (command.executeSchemaMDX(aDimName, mdx))
					return command._getIntValueOnColumn();
			}
			catch (Exception e)
			{
				IAReport.__e(new object[] { e, null, IAExceptionCodes.IA_TXT_EX_MEMBS, "Base - member", "Schema discover desc count by MDX Query", true });
			}
			finally
			{
				if (command != null)
					command.Close();
			}
			return 0;
		}

		/// <summary>
		/// Counts what DESCENDANTS(aName, -1, LEAVES) returns, with the same temporary-measure
		/// approach. Returns 0 on failure.
		/// </summary>
		internal static int GetLeafCount(IABaseSession aSession, string aDimName, string aName)
		{
			string aCountMember = "[Measures].[__x__]";
			string mdx;

			mdx = "WITH MEMBER ";
			mdx += aCountMember;
			mdx += " AS 'COUNT(DESCENDANTS(";
			mdx += _Name_(aName);
			mdx += ",-1,LEAVES))' SELECT {";
			mdx += aCountMember;
			mdx += "} ON COLUMNS FROM ";
			mdx += "[" + aSession.cubeName + "]";

			IABaseCommand command = null;
			try
			{
				command = new IABaseCommand(aSession);
				if (command.executeSchemaMDX(aDimName, mdx))
					return command._getIntValueOnColumn();
			}
			catch (Exception e)
			{
				IAReport.__e(new object[] { e, null, IAExceptionCodes.IA_TXT_EX_MEMBS, "Base - member", "Schema discover leaf count by MDX Query", true });
			}
			finally
			{
				if (command != null)
					command.Close();
			}
			return 0;
		}
		#endregion

		#region members_calc
		/// <summary>
		/// Lists the calculated (formula) members of the cube from the Members schema rowset, with
		/// tree operation IA_TO_ALL. Each row reaches byMethod as a 13-element array.
		/// </summary>
		internal static void GetCalcMembersBySchema(IABaseSession aSession, IABase.LoadDelegate byMethod)
		{
			Adomd13Proxy.BIConnection conn = null;
			DataSet ds;
			DataTable dt;
			try
			{
				conn = aSession.baseConnection.getConnection(aSession.SessionID);
				ds = conn.GetSchemaDataSet(AdomdSchemaGuid.Members, null, null, aSession.cubeName, null, null, null, null, null, null, null, (int)MemberTypeEnum.Formula, (int)IA_TREEOPS.IA_TO_ALL);
				dt = ds.Tables[0];
				foreach (DataRow row in dt.Rows)
				{
					try
					{
						// The field order matches the 12 fields the constructor builds, with
						// EXPRESSION added as a 13th. Level number, parent count and children
						// cardinality are set to 0.0, and the type is fixed to Formula.
						object[] m = { row["MEMBER_NAME"], row["MEMBER_CAPTION"], row["MEMBER_UNIQUE_NAME"], row["DESCRIPTION"], (double)0, MemberTypeEnum.Formula, row["PARENT_UNIQUE_NAME"], (double)0,
									   row["LEVEL_UNIQUE_NAME"], row["HIERARCHY_UNIQUE_NAME"], row["DIMENSION_UNIQUE_NAME"], (double)0, row["EXPRESSION"] };
						byMethod(m);
					}
					catch (ArgumentException)
					{
						// ignore missing fields
					}
					catch (Exception e)
					{
						// Any other error is rethrown and caught by the outer handler, which
						// reports it and stops processing the remaining rows.
						throw new Exception("Fails access to column in calc members DataSet " + e.Message);
					}
				}
				ds.Dispose();
			}
			catch (Exception e)
			{
				IAReport.__e(new object[] { e, null, IAExceptionCodes.IA_TXT_EX_MEMBS, "Base - calc members", "Getting calc member details", false });
			}
		}

		/// <summary>
		/// EXCEPT of ALLMEMBERS and MEMBERS leaves only the calculated members, which are loaded as
		/// formula members. The hierarchy is used when one is given, and the dimension otherwise.
		/// Returns the value from _loadMembersOnColumn, -1 when the query does not execute, or 0
		/// when it throws.
		/// </summary>
		internal static int GetCalcMembers(IABaseSession aSession, string aDimName, string aHierName, IABase.LoadDelegate byMethod)
		{
			string h = aHierName != null ? aHierName : aDimName;
			string mdx;

			mdx = "SELECT ";
			mdx += "EXCEPT({";
			mdx += h;
			mdx += ".ALLMEMBERS}, {";
			mdx += h;
			mdx += ".MEMBERS})";
			mdx += " ON COLUMNS FROM ";
			mdx += "[" + aSession.cubeName + "]";

			IABaseCommand command = null;
			try
			{
				command = new IABaseCommand(aSession);
				if (command.executeSchemaMDX(aDimName, mdx))
					return command._loadMembersOnColumn(-1, aDimName, IAMemberTypes.MDMEMBER_TYPE_FORMULA, byMethod);
				return -1;
			}
			catch (Exception e)
			{
				IAReport.__e(new object[] { e, null, IAExceptionCodes.IA_TXT_EX_MEMBS, "Base - member", "Schema discover calculated members by MDX Query", true });
				return 0;
			}
			finally
			{
				if (command != null)
					command.Close();
			}
		}
		#endregion

		#region members_related
		/// <summary>
		/// Returns the members that ASCENDANTS gives for the member, as read by _loadSetOnColumn.
		/// On any failure it returns a new empty ArrayList rather than null.
		/// </summary>
		internal static System.Collections.ArrayList GetAscendants(IABaseSession aSession, string aDimName, string aMemberName)
		{
			string mdx;

			mdx = "SELECT ";
			mdx += "ASCENDANTS(";
			mdx += aMemberName;
			mdx += ") ON COLUMNS FROM ";
			mdx += "[" + aSession.cubeName + "]";

			IABaseCommand command = null;
			try
			{
				command = new IABaseCommand(aSession);
				if (command.executeSchemaMDX(aDimName, mdx))
					return command._loadSetOnColumn(-1, aDimName, IAEngineEnum.IAMemberTypes.MDMEMBER_TYPE_REGULAR);
				return new System.Collections.ArrayList();
			}
			catch (Exception e)
			{
				IAReport.__e(new object[] { e, null, IAExceptionCodes.IA_TXT_EX_MEMBS, "Base - member", "Schema discover Ascendants by MDX Query", true });
				return new System.Collections.ArrayList();
			}
			finally
			{
				if (command != null)
					command.Close();
			}
		}

		/// <summary>
		/// Passes the parent of aMemberName to byMethod. Nothing is passed when the query does not
		/// execute or throws.
		/// </summary>
		internal static void GetParent(IABaseSession aSession, string aDimName, string aMemberName, IABase.LoadDelegate byMethod)
		{
			string mdx;

			mdx = "SELECT {";
			mdx += aMemberName;
			mdx += ".PARENT}";
			mdx += " ON COLUMNS FROM ";
			mdx += "[" + aSession.cubeName + "]";

			IABaseCommand command = null;
			try
			{
				command = new IABaseCommand(aSession);
				if (command.executeSchemaMDX(aDimName, mdx))
					command._loadMembersOnColumn(-1, aDimName, IAMemberTypes.MDMEMBER_TYPE_REGULAR, byMethod);
			}
			catch (Exception e)
			{
				IAReport.__e(new object[] { e, null, IAExceptionCodes.IA_TXT_EX_MEMBS, "Base - member", "Schema discover parent by MDX Query", true });
			}
			finally
			{
				if (command != null)
					command.Close();
			}
		}

		/// <summary>
		/// Evaluates member.HIERARCHY.UNIQUENAME in a temporary measure and returns that string, or
		/// null on failure. The member name is escaped because it is placed inside the quoted
		/// expression.
		/// </summary>
		internal static string GetHierarchyName(IABaseSession aSession, string aDimName, string aLevelName, string aMemberName)
		{
			string aQueryMember = "[Measures].[__x__]";
			string mdx;

			mdx = "WITH MEMBER ";
			mdx += aQueryMember;
			mdx += " AS '";
			mdx += _Name_(aMemberName);
			mdx += ".HIERARCHY.UNIQUENAME' SELECT {";
			mdx += aQueryMember;
			mdx += "} ON COLUMNS FROM ";
			mdx += "[" + aSession.cubeName + "]";

			IABaseCommand command = null;
			try
			{
				command = new IABaseCommand(aSession);
				if (command.executeSchemaMDX(aDimName, mdx))
					return command._getStringValueOnColumn();
			}
			catch (Exception e)
			{
				IAReport.__e(new object[] { e, null, IAExceptionCodes.IA_TXT_EX_MEMBS, "Base - member", "Schema discover hierarchy name by MDX Query", true });
			}
			finally
			{
				if (command != null)
					command.Close();
			}
			return null;
		}

		/// <summary>
		/// Same approach as GetHierarchyName, using LEVEL.UNIQUENAME.
		/// </summary>
		internal static string GetLevelName(IABaseSession aSession, string aDimName, string aMemberName)
		{
			string aQueryMember = "[Measures].[__x__]";
			string mdx;

			mdx = "WITH MEMBER ";
			mdx += aQueryMember;
			mdx += " AS '";
			mdx += _Name_(aMemberName);
			mdx += ".LEVEL.UNIQUENAME' SELECT {";
			mdx += aQueryMember;
			mdx += "} ON COLUMNS FROM ";
			mdx += "[" + aSession.cubeName + "]";

			IABaseCommand command = null;
			try
			{
				command = new IABaseCommand(aSession);
				if (command.executeSchemaMDX(aDimName, mdx))
					return command._getStringValueOnColumn();
			}
			catch (Exception e)
			{
				IAReport.__e(new object[] { e, null, IAExceptionCodes.IA_TXT_EX_MEMBS, "Base - member", "Schema discover level name by MDX Query", true });
			}
			finally
			{
				if (command != null)
					command.Close();
			}
			return null;
		}
		#endregion

		#region members_from_sets
		/// <summary>
		/// Loads every member in the set or tuple expression. The expression is wrapped in braces
		/// and no dimension is passed, so members are loaded with type MDMEMBER_TYPE_UNKNOWN.
		/// </summary>
		internal static void GetMembersOfSetOrTuple(IABaseSession aSession, IAUserSession.IAMemberSet aSet, IABase.LoadDelegate byMethod)
		{
			IABaseCommand command = null;
			string mdx;

			mdx = "SELECT { ";
			mdx += aSet.MDXExpression;
			mdx += " } ON COLUMNS FROM ";
			mdx += "[" + aSession.cubeName + "]";

			try
			{
				command = new IABaseCommand(aSession);
				if (command.executeSchemaMDX(null, mdx))
					command._loadMembersOnColumn(-1, null, IAMemberTypes.MDMEMBER_TYPE_UNKNOWN, byMethod);
			}
			catch (Exception e)
			{
				IAReport.__e(new object[] { e, null, IAExceptionCodes.IA_TXT_EX_MEMBS, "Base - member", "Schema discover members of set by MDX Query", true });
			}
			finally
			{
				if (command != null)
					command.Close();
			}
		}

		/// <summary>
		/// Loads the members of aLevelName, paged the same way as the regular pass in GetChildren,
		/// with no separate calculated pass.
		/// </summary>
		internal static void GetMembers(IABaseSession aSession, string aDimName, string aLevelName, int sub_from, int sub_count, IABase.LoadDelegate byMethod)
		{
			IABaseCommand command = null;
			string mdx;

			{
				mdx = "SELECT ";
				if (sub_from > -1)
					mdx += "SUBSET (";
				mdx += "{";
				mdx += aLevelName;
				mdx += ".MEMBERS}";
				if (sub_from > -1)
					mdx += "," + sub_from + "," + sub_count + ") ";
				mdx += " ON COLUMNS FROM ";
				mdx += "[" + aSession.cubeName + "]";

				try
				{
					command = new IABaseCommand(aSession);
					if (command.executeSchemaMDX(aDimName, mdx))
						command._loadMembersOnColumn(-1, aDimName, IAMemberTypes.MDMEMBER_TYPE_REGULAR, byMethod);
				}
				catch (Exception e)
				{
					IAReport.__e(new object[] { e, null, IAExceptionCodes.IA_TXT_EX_MEMBS, "Base - member", "Schema discover children by MDX Query", true });
				}
				finally
				{
					if (command != null)
						command.Close();
				}
			}
		}
		#endregion services

		/// <summary>
		/// Convert.ToString turns a null property value into an empty string, so a lookup failure
		/// returns "" rather than null.
		/// </summary>
		internal static string GetExpression(IABaseSession aSession, string aMemberName)
		{
			object obj = GetMemberProperties(aSession, aMemberName, "EXPRESSION");
			return Convert.ToString(obj);
		}

		/// <summary>
		/// A failed lookup returns -1 cast to IAMemberTypes. Otherwise the numeric property value
		/// is cast directly.
		/// </summary>
		internal static IAMemberTypes GetMemberType(IABaseSession aSession, string aMemberName)
		{
			object obj = GetMemberProperties(aSession, aMemberName, "MEMBER_TYPE");
			int i = obj == null ? -1 : Convert.ToInt32(obj);
			return (IAMemberTypes)i;
		}

		#endregion

		#region members_schema
		/// <summary>
		/// Bit flags passed as the tree operation restriction of the Members schema rowset. The
		/// combined values are sums: IA_TO_ALL 24 is SELF|DESCENDANTS, IA_TO_FIRST 12 is
		/// PARENT|SELF, and IA_TO_LOAD_MEMBERS 29 is CHILDREN|PARENT|SELF|DESCENDANTS.
		/// </summary>
		internal enum IA_TREEOPS
		{
			IA_TO_CHILDREN = 1,
			IA_TO_SIBLINGS = 2,
			IA_TO_PARENT = 4,
			IA_TO_SELF = 8,
			IA_TO_DESCENDANTS = 16,
			IA_TO_ACNCESTORS = 32,
			IA_TO_ALL = 24,
			IA_TO_FIRST = 12,
			IA_TO_LOAD_MEMBERS = 29
		}

		/// <summary>
		/// Creates an instance without querying anything.
		/// </summary>
		internal IABaseMembers()
		{ }

		/// <summary>
		/// The overloads fill the unused restrictions with null and forward to the full
		/// constructor.
		/// </summary>
		internal IABaseMembers(IABaseSession aSession, String aDimName, String aHierName, IA_TREEOPS treeop, IABase.LoadDelegate byMethod) :
			this(aSession, aDimName, aHierName, null, null, null, treeop, byMethod)
		{ }

		internal IABaseMembers(IABaseSession aSession, String aDimName, String aHierName, string aLevelName, String aMemberName, IA_TREEOPS treeop, IABase.LoadDelegate byMethod) :
			this(aSession, aDimName, aHierName, aLevelName, null, aMemberName, treeop, byMethod)
		{ }

		internal IABaseMembers(IABaseSession aSession, String aDimName, String aHierName, double aLevel, IA_TREEOPS treeop, IABase.LoadDelegate byMethod) :
			this(aSession, aDimName, aHierName, null, aLevel, null, treeop, byMethod)
		{ }

		internal IABaseMembers(IABaseSession aSession, String aDimName, IA_TREEOPS treeop, IABase.LoadDelegate byMethod) :
			this(aSession, aDimName, null, null, null, null, treeop, byMethod)
		{ }

		/// <summary>
		/// Queries the Members schema rowset, filtered by cube and by any non-null dimension,
		/// hierarchy, level, level number or member restriction. Each row goes to byMethod as a
		/// 12-element array, and errors are reported with this instance as context.
		/// </summary>
		internal IABaseMembers(IABaseSession aSession, String aDimName, String aHierName, String aLevelName, object aLevel, String aMemberName, IA_TREEOPS treeop, IABase.LoadDelegate byMethod)
		{
			Adomd13Proxy.BIConnection conn = null;
			DataSet ds;
			DataTable dt;
			try
			{
				conn = aSession.baseConnection.getConnection(aSession.SessionID);
				// A member name that starts with "[" is sent as the unique-name restriction. Any
				// other name is sent as the plain member-name restriction.
				ds = conn.GetSchemaDataSet(AdomdSchemaGuid.Members, null, null, aSession.cubeName, aDimName, aHierName, aLevelName, aLevel,
					aMemberName == null ? null : (aMemberName.StartsWith("[") ? null : aMemberName),
					aMemberName == null ? null : (aMemberName.StartsWith("[") ? aMemberName : null), null, null, (int)treeop);
				dt = ds.Tables[0];
				foreach (DataRow row in dt.Rows)
				{
					try
					{
						object[] m = { row["MEMBER_NAME"], row["MEMBER_CAPTION"], row["MEMBER_UNIQUE_NAME"], row["DESCRIPTION"],
                                       row["LEVEL_NUMBER"], row["MEMBER_TYPE"], row["PARENT_UNIQUE_NAME"], row["PARENT_COUNT"],
                                       row["LEVEL_UNIQUE_NAME"], row["HIERARCHY_UNIQUE_NAME"], row["DIMENSION_UNIQUE_NAME"], row["CHILDREN_CARDINALITY"] };
						byMethod(m);
					}
					catch (ArgumentException)
					{
						// ignore missing fields
					}
					catch (Exception e)
					{
						throw new Exception("Fails access to column in members DataSet " + e.Message);
					}
					// With IA_TO_FIRST the loop stops after the first row, even when that row was
					// skipped for a missing column.
					if (treeop == IA_TREEOPS.IA_TO_FIRST)
						break;
				}
				ds.Dispose();
			}
			catch (Exception e)
			{
				IAReport.__e(new object[] { e, this, IAExceptionCodes.IA_TXT_EX_MEMBS, "Base - members", "Getting member details", false });
			}
		}
		#endregion
	}
}
