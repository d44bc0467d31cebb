/*
 * Public cellset facade. The constructor picks a proxy by the cube definition's AdomdType, not the
 * connection's, and Axes, FilterAxis, Cells and Close all forward to it. ADOMDDBV8 uses the ADOMD
 * COM proxy, while AdomdClientV9 and Mondrian share one proxy class.
 */
using ADODB;
using ADOMD;
using Microsoft.AnalysisServices.AdomdClient;

namespace ValmeVex.AdomdProxy
{
	public class BICellSet : BIProxyManagerBase
	{
		private ADOMDCellSetBase ADOMDCellSetBaseObject => (ADOMDCellSetBase)ADOMDBaseObject;

		internal BICubeDef BICubeDefObject => ADOMDCellSetBaseObject.BICubeDefObject;

		public object ADOMDCellSetObject => ADOMDCellSetBaseObject.ADOMDObject;

		public BIAxisCollection Axes => ADOMDCellSetBaseObject.Axes;

		public BIAxis FilterAxis => ADOMDCellSetBaseObject.FilterAxis;

		public BICellCollection Cells => ADOMDCellSetBaseObject.Cells;

		internal BICellSet(object oADOMDCellSet, BIConnection oBIConnection, BICubeDef oBICubeDef)
		{
			AdomdType = oBICubeDef.AdomdType;
			if (AdomdTypeEnum.ADOMDDBV8 == AdomdType)
			{
				ADOMDBaseObject = new ADOMDCellSetProxy(this, oADOMDCellSet, oBIConnection, oBICubeDef);
			}
			else if (AdomdType == AdomdTypeEnum.AdomdClientV9 || AdomdTypeEnum.Mondrian == AdomdType)
			{
				ADOMDBaseObject = new AdomdClientV9CellSetProxy(this, oADOMDCellSet, oBIConnection, oBICubeDef);
			}
		}

		public void Close()
		{
			ADOMDCellSetBaseObject.Close();
		}
	}
}
