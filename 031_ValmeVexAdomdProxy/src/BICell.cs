/*
 * Public cell facade: it picks an implementation from the parent cellset's AdomdType and forwards
 * Value, FormattedValue, properties and the raw cell to it. ADOMDDBV8 gets ADOMDCellProxy, while
 * AdomdClientV9 and Mondrian share AdomdClientV9CellProxy.
 */
namespace ValmeVex.AdomdProxy
{
	public class BICell : BIProxyManagerBase
	{
		private BICellSet _oParentBICellSet;
		private ADOMDCellBase ADOMDCellBaseObject
		{
			get
			{
				return (ADOMDCellBase)base.ADOMDBaseObject;
			}
		}
		internal BICellSet ParentBICellSetObject
		{
			get
			{
				// The parent is read back from the proxy, which was given the same cellset as the
				// _oParentBICellSet field.
				return this.ADOMDCellBaseObject.ParentBICellSetObject;
			}
		}
		public object ADOMDCellObject
		{
			get
			{
				return this.ADOMDCellBaseObject.ADOMDObject;
			}
		}
		public object Value
		{
			get
			{
				return this.ADOMDCellBaseObject.Value;
			}
		}
		public string FormattedValue
		{
			get
			{
				return this.ADOMDCellBaseObject.FormattedValue;
			}
		}
		public BICellPropertyCollection CellProperties
		{
			get
			{
				return this.ADOMDCellBaseObject.CellProperties;
			}
		}
		internal BICell(object oADOMDCell, BICellSet oParentBICellSet)
		{
			this._oParentBICellSet = oParentBICellSet;
			// The type has to be copied first because it selects the proxy; for any type other
			// than the three handled here no proxy is created, and the forwarding properties then
			// have nothing to read.
			base.AdomdType = oParentBICellSet.AdomdType;
			if (AdomdTypeEnum.ADOMDDBV8 == base.AdomdType)
			{
				base.ADOMDBaseObject = new ADOMDCellProxy(this, oADOMDCell, oParentBICellSet);
			}
			else if (base.AdomdType == AdomdTypeEnum.AdomdClientV9 || base.AdomdType == AdomdTypeEnum.Mondrian)
			{
				base.ADOMDBaseObject = new AdomdClientV9CellProxy(this, oADOMDCell, oParentBICellSet);
			}
		}
	}
}
