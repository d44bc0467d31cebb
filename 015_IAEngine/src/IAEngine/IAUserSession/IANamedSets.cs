/*
 * Keeps the named sets of a session, loading existing ones through IABaseSets and creating or
 * dropping sets on request. Each create or drop notifies the owning IASession through
 * NamedSetsUpdated. Generate_SessionNamedSets_MDX writes session-scoped sets as MDX SET clauses.
 */
using System.Runtime.InteropServices;
using System.Windows.Forms;
using IAEngine;
using IAEngine.IAEngineEnum;
using IAEngine.IAMetadata;
using IAEngine.IAEngineMDX;

namespace IAEngine.IAUserSession
{
	[ComVisible(true)]
	[ClassInterface(ClassInterfaceType.AutoDual)]
	public class IANamedSets : IARootCollection, IIANamedSets
	{
		public IANamedSets() : base(null)
		{

		}

		public IANamedSets(IARoot sender) : base(sender)
		{
			IABaseSets.Load((IABaseSession)baseSession , __delegate_load);
		}

		/// <summary>
		/// Returns null when the server-side create fails; the set is added only on success, but
		/// the session is notified either way.
		/// </summary>
		public IANamedSet CreateNamedSetFromString(string aCaption, string anExpression, IA_DDLScopeConstants aScope, string anId, object aHint)
		{
            IANamedSet aNamedSet = new IANamedSet(this, anId);
			aNamedSet.Caption = aCaption;
			aNamedSet.ExpressionString = anExpression;
			aNamedSet.Scope = aScope;
			aNamedSet.PersistenceID = anId;

			if (aNamedSet.CreateNamedSetFromString())
			{
				this.Add(aNamedSet);
			}
            else
			{
				aNamedSet = null;
			}
			((IASession)mySession).NamedSetsUpdated();
			return aNamedSet;
		}

		/// <summary>
		/// Same flow as CreateNamedSetFromString, except the expression comes from the member set
		/// passed to CreateNamedSetFromSet.
		/// </summary>
		public IANamedSet CreateNamedSetFromSet(string aCaption, IAMemberSet aSet, IA_DDLScopeConstants aScope, string anId, object aHint)
		{
            IANamedSet aNamedSet = new IANamedSet(this, anId);
			aNamedSet.Caption = aCaption;
			aNamedSet.Scope = aScope;
			aNamedSet.PersistenceID = anId;

            if (aNamedSet.CreateNamedSetFromSet(aSet))
			{
				this.Add(aNamedSet);
			}
            else
			{
				aNamedSet = null;
			}
			((IASession)mySession).NamedSetsUpdated();
			return aNamedSet;
		}

        /// <summary>
        /// The set drops itself first, then the session is notified, then it leaves this
        /// collection; if DropSelf throws, the set stays listed.
        /// </summary>
        public void DropNamedSet(IANamedSet aSet, object hint)
		{
			aSet.DropSelf();
			((IASession)mySession).NamedSetsUpdated();
			this.RemoveThis(aSet);
		}

        /// <summary>
        /// Only sets with session scope are emitted, each as SET name AS followed by its quoted
        /// expression in braces.
        /// </summary>
        internal void Generate_SessionNamedSets_MDX(IAEngineMDXGenerator m)
		{
			foreach (IANamedSet set in this)
			{
				if (set.Scope == IA_DDLScopeConstants.IA_DDL_SCOPE_SESSION)
				{
					// When _clause_start returns false, this set writes nothing.
					if (m.M._clause_start("SET"))
					{
						m.M._emit_string(m.M.MDX_Semantic_NameForm(new string[] { set.Name }));
						m.M._emit_string(" AS ");
						m.M._emit_qstring(m.M.MDX_Semantic_Encl((System.Text.RegularExpressions.Regex)IAEngineMDXGenerator._IAEnclCurlRx, "{", m.M.MDX_Semantic_Quote(set.ExpressionString), "}"));
						m.M._clause_end();
					}
				}
			}
		}

        public IANamedSet this[object index]
		{
			[System.Diagnostics.DebuggerNonUserCode()]
			get
			{
				return (IANamedSet) _get_this(index);
			}
		}

		/// <summary>
		/// Adds a loaded set only when looking up its UniqueName in this collection yields null, so
		/// a repeated row is ignored.
		/// </summary>
		internal void __delegate_load(object[] a)
		{
            IANamedSet xx = new IANamedSet(this, a);
			if (this[xx.UniqueName] == null)
			{
				this.Add(xx);
			}
		}

	}
}
