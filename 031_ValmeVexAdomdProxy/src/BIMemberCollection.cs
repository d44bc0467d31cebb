/*
 * Builds a member list eagerly in the constructor from one of four sources, checked in order: a
 * cellset, a ready List<BIMember>, an ADOMD COM Members collection, or an ADOMD.NET
 * MemberCollection. Members are keyed by unique name. The collection is marked fully loaded at the
 * end, so ReadAllData only reports Count and the indexers read the cache directly.
 */
using System.Collections.Generic;
using ADODB;
using ADOMD;
using Microsoft.AnalysisServices.AdomdClient;
using MemberCollection = Microsoft.AnalysisServices.AdomdClient.MemberCollection;

namespace ValmeVex.AdomdProxy
{
	public class BIMemberCollection : BICollectionBase<BIMember>
	{
		private BIMemberParent _oParentBIMemberParent;

		public BIMember this[int index] => IndexedCollection[index];

		public BIMember this[string index] => KeyedCollection[index];

		internal BIMemberCollection(object oADOMDMemberCollection, BIMemberParent oBIMemberParent)
		{
			_oParentBIMemberParent = oBIMemberParent;
			AdomdType = oBIMemberParent.AdomdType;
			// The cellset and list checks come before the back-end checks, so they apply to any
			// AdomdType.
			if (oADOMDMemberCollection is BICellSet)
			{
				// Any exception while walking the axis is swallowed, leaving whatever members were
				// added before it.
				try
				{
					BICellSet bICellSet = (BICellSet)oADOMDMemberCollection;
					// Only the first axis is read. A member appearing in several positions is kept
					// once, at its first occurrence.
					BIPositionCollection positions = bICellSet.Axes[0].Positions;
					for (int i = 0; i < positions.Count; i++)
					{
						BIMemberCollection members = positions[i].Members;
						for (int j = 0; j < members.Count; j++)
						{
							BIMember bIMember = positions[i].Members[j];
							if (KeyedCollection.ContainsKey(bIMember.UniqueName))
							{
								continue;
							}
							AddCollectionItem(bIMember.UniqueName, bIMember);
						}
					}
				}
				catch
				{
				}
			}
			else if (oADOMDMemberCollection is List<BIMember>)
			{
				foreach (BIMember item in (List<BIMember>)oADOMDMemberCollection)
				{
					// List items are added without a duplicate check.
					AddCollectionItem(item.UniqueName, item);
				}
			}
			else if (AdomdTypeEnum.ADOMDDBV8 == AdomdType)
			{
				for (int k = 0; k < ((Members)oADOMDMemberCollection).Count; k++)
				{
					ADOMD.Member member = ((Members)oADOMDMemberCollection)[k];
					AddCollectionItem(member.UniqueName, new BIMember(member, oBIMemberParent));
					// Each COM member is handed to the release helper after it is wrapped, and the
					// collection follows after the loop.
					ValmeVex.Utility.InteropServicesHelper.ReleaseComObject(member);
				}
				ValmeVex.Utility.InteropServicesHelper.ReleaseComObject(oADOMDMemberCollection);
			}
			else if (AdomdType == AdomdTypeEnum.AdomdClientV9 || AdomdType == AdomdTypeEnum.Mondrian)
			{
				if (oADOMDMemberCollection is MemberCollection)
				{
					foreach (Microsoft.AnalysisServices.AdomdClient.Member item2 in (MemberCollection)oADOMDMemberCollection)
					{
						AddCollectionItem(item2.UniqueName, new BIMember(item2, oBIMemberParent));
					}
				}
			}
			AllDataLoaded = true;
		}

		protected override int ReadAllData(bool bCountOnly)
		{
			if (AllDataLoaded)
			{
				return Count;
			}
			int num = base.ReadAllData(bCountOnly);
			return IndexedCollection.Count;
		}
	}
}
