/*
 * Adapts an ADOMD.NET Property: populating replaces whatever name and value the base holds with
 * those read from the wrapped Property object.
 */
using Microsoft.AnalysisServices.AdomdClient;
namespace ValmeVex.AdomdProxy
{
	internal class AdomdClientV9PropertyProxy : ADOMDPropertyBase
	{
		private Property AdomdClientProperty
		{
			get
			{
				return (Property)this.ADOMDObject;
			}
		}
		internal AdomdClientV9PropertyProxy(string strPropertyName, object oPropertyValue, BIProxyManagerBase oParentBIObject) : base(strPropertyName, oPropertyValue, oParentBIObject)
		{
		}
		internal override void PopulateADOMDProperties()
		{
			base.PopulateADOMDProperties();
			base.Name = this.AdomdClientProperty.Name;
			base.Value = this.AdomdClientProperty.Value;
		}
	}
}
