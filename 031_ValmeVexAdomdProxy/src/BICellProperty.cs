/*
 * Public cell property wrapper that picks its back-end proxy from the parent cell's AdomdType.
 * ADOMDDBV8 gets the ADODB proxy, while AdomdClientV9 and Mondrian share one proxy. Name and Value
 * are read through that proxy.
 */
namespace ValmeVex.AdomdProxy
{
	public class BICellProperty : BIProxyManagerBase
	{
		private BICell _oParentBICell;

		private ADOMDCellPropertyBase ADOMDCellPropertyBaseObject => (ADOMDCellPropertyBase)ADOMDBaseObject;

		public object ADOMDCellPropertyObject => ADOMDCellPropertyBaseObject.ADOMDObject;

		public string Name => ADOMDCellPropertyBaseObject.Name;

		public object Value => ADOMDCellPropertyBaseObject.Value;

		internal BICellProperty(object oADOMDCellProperty, BICell oParentBICell)
		{
			_oParentBICell = oParentBICell;
			AdomdType = oParentBICell.AdomdType;
			// No AdomdType value other than these three gets a proxy.
			if (AdomdTypeEnum.ADOMDDBV8 == AdomdType)
			{
				ADOMDBaseObject = new ADODBCellPropertyProxy(oADOMDCellProperty, oParentBICell);
			}
			else if (AdomdType == AdomdTypeEnum.AdomdClientV9 || AdomdType == AdomdTypeEnum.Mondrian)
			{
				ADOMDBaseObject = new AdomdClientV9CellPropertyProxy(oADOMDCellProperty, oParentBICell);
			}
		}
	}
}
