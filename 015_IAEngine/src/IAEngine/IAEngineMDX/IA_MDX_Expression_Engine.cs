using System;
using System.Collections;
using System.Text.RegularExpressions;
using IAEngine.IAUserCommand;
using IAEngine.IAUserSession;

namespace IAEngine.IAEngineMDX
{
	/// <summary>
	/// The MDX calculation engine: works out which cube members a calculation reads.
	/// </summary>
	public partial class IA_MDX_Expression_Engine
	{
		/// <summary>
		/// A member reference: bracketed names joined by dots, e.g. [Product].[Bikes].[Road].
		/// </summary>
		static readonly Regex _memberRef = new Regex(@"\[[^\]]+\](\s*\.\s*\[[^\]]+\])+");

		/// <summary>
		/// The base (non-calculated) members a calculated member's expression refers to, following
		/// references to other calculated members of the session.
		/// </summary>
		internal static ArrayList DependentBaseMembers(IACommand aCommand, IAMember aMember)
		{
			IACalcMember calc = aMember as IACalcMember;
			if (calc == null)
				calc = aCommand.Session.FindCalcMemberByName(aMember.UniqueName);
			return calc == null ? new ArrayList() : DependentBaseMembers(aCommand, calc.ExpressionString);
		}

		/// <summary>
		/// The base members an MDX expression refers to; names the session cannot resolve are
		/// left out.
		/// </summary>
		internal static ArrayList DependentBaseMembers(IACommand aCommand, string anExpression)
		{
			ArrayList found = new ArrayList();
			_collect(aCommand.Session, anExpression, found, new Hashtable());
			return found;
		}

		static void _collect(IASession aSession, string anExpression, ArrayList found, Hashtable seen)
		{
			if (string.IsNullOrEmpty(anExpression))
				return;
			foreach (Match mx in _memberRef.Matches(anExpression))
			{
				string name = Regex.Replace(mx.Value, @"\]\s*\.\s*\[", "].[");
				if (seen.ContainsKey(name))
					continue;
				seen[name] = true;
				IACalcMember calc = aSession.FindCalcMemberByName(name);
				if (calc != null)
				{
					_collect(aSession, calc.ExpressionString, found, seen);
					continue;
				}
				IAMember m = aSession.LookupMember(name);
				if (m != null && !m.IsCalculatedMember)
					found.Add(m);
			}
		}
	}
}
