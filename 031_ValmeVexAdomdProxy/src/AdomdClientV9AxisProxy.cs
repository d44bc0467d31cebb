/*
 * Adapts an ADOMD.NET Axis: populating copies the axis name and wraps the client's Positions
 * collection, with this axis's BIAxis as the parent of each position.
 */
using Microsoft.AnalysisServices.AdomdClient;
namespace ValmeVex.AdomdProxy
{
	internal class AdomdClientV9AxisProxy : ADOMDAxisBase
	{
		private Axis AdomdClientAxis
		{
			get
			{
				return (Axis)this.ADOMDObject;
			}
		}
		internal AdomdClientV9AxisProxy(BIAxis oBIAxis, object oADOMDAxis, BICellSet oBICellSet) : base(oBIAxis, oADOMDAxis, oBICellSet)
		{
		}
		internal override void PopulateADOMDProperties()
		{
			base.PopulateADOMDProperties();
			base.Name = this.AdomdClientAxis.Name;
			base.Positions = new BIPositionCollection(this.AdomdClientAxis.Positions, this.BIAxisObject);
		}
	}
}
