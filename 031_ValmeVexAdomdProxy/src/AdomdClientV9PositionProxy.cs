/*
 * Adapts an ADOMD.NET Position: populating copies its ordinal, while the member collection is
 * built lazily on first access.
 */
using Microsoft.AnalysisServices.AdomdClient;
namespace ValmeVex.AdomdProxy
{
	internal class AdomdClientV9PositionProxy : ADOMDPositionBase
	{
		private Position AdomdClientPosition
		{
			get
			{
				return (Position)this.ADOMDObject;
			}
		}
		public override BIMemberCollection Members
		{
			get
			{
				// The wrapper is created once and cached in the base, so later reads return the
				// same BIMemberCollection instance.
				if (base.Members == null)
				{
					base.Members = new BIMemberCollection(this.AdomdClientPosition.Members, this.BIPositionObject);
				}
				return base.Members;
			}
		}
		internal AdomdClientV9PositionProxy(BIPosition oBIPosition, object oADOMDPosition, BIAxis oParentBIAxis) : base(oBIPosition, oADOMDPosition, oParentBIAxis)
		{
		}
		internal override void PopulateADOMDProperties()
		{
			base.PopulateADOMDProperties();
			base.Ordinal = this.AdomdClientPosition.Ordinal;
		}
	}
}
