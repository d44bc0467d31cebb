/*
 * Public dimension facade, built by the dimension collection. It takes the back-end type from its
 * parent cube definition and wraps the given object: the ADOMD proxy for ADOMDDBV8, or a shared
 * proxy for AdomdClientV9 and Mondrian. For ADOMDDBV8 the object is the Fields of the current
 * dimensions-schema record, and the collection reads UniqueName right after construction, before
 * moving to the next record. Names, captions and hierarchies come from the proxy. The connection
 * is reached through the parent cube definition.
 */
using ADODB;
using ADOMD;
using Microsoft.AnalysisServices.AdomdClient;
using MemberCollection = Microsoft.AnalysisServices.AdomdClient.MemberCollection;

namespace ValmeVex.AdomdProxy
{
	public class BIDimension : BIProxyManagerBase
	{
		private ADOMDDimensionBase ADOMDDimensionBaseObject => (ADOMDDimensionBase)ADOMDBaseObject;

		internal BIConnection BIConnectionObject => BICubeDefObject.BIConnectionObject;

		internal BICubeDef BICubeDefObject => ADOMDDimensionBaseObject.ParentBICubeDefObject;

		public object ADOMDDimensionObject => ADOMDDimensionBaseObject.ADOMDObject;

		public BIHierarchyCollection Hierarchies => ADOMDDimensionBaseObject.Hierarchies;

		public string Name => ADOMDDimensionBaseObject.Name;

		public string Caption => ADOMDDimensionBaseObject.Caption;

		public string Description => ADOMDDimensionBaseObject.Description;

		public BIHierarchyCollection AttributeHierarchies => ADOMDDimensionBaseObject.AttributeHierarchies;

		public string UniqueName => ADOMDDimensionBaseObject.UniqueName;

		internal BICubeDef ParentBICubeDefObject => ADOMDDimensionBaseObject.ParentBICubeDefObject;

		internal BIDimension(object oADOMDDimension, BICubeDef oParentBICubeDef)
		{
			AdomdType = oParentBICubeDef.AdomdType;
			if (AdomdTypeEnum.ADOMDDBV8 == AdomdType)
			{
				ADOMDBaseObject = new ADOMDDimensionProxy(this, oADOMDDimension, oParentBICubeDef);
			}
			else if (AdomdType == AdomdTypeEnum.AdomdClientV9 || AdomdType == AdomdTypeEnum.Mondrian)
			{
				ADOMDBaseObject = new AdomdClientV9DimensionProxy(this, oADOMDDimension, oParentBICubeDef);
			}
		}
	}
}
