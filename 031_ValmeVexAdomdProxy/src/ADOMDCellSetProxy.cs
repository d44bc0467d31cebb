/*
 * Wraps an ADOMD Cellset and, once the cellset is open, builds the axis, filter-axis and cell
 * wrappers that the rest of the object model reads. Populate must run after the cellset has been
 * opened, and Close tears down the base state before closing the underlying cellset.
 */
using ADOMD;
namespace ValmeVex.AdomdProxy
{
	internal class ADOMDCellSetProxy : ADOMDCellSetBase
	{
		private Cellset ADOMDCellSet
		{
			get
			{
				return (Cellset)this.ADOMDObject;
			}
		}
		internal ADOMDCellSetProxy(BICellSet oBICellSet, object oADOMDCellSet, BIConnection oBIConnection, BICubeDef oBICubeDef) : base(oBICellSet, oADOMDCellSet, oBIConnection, oBICubeDef)
		{
		}
		internal override void PopulateADOMDProperties()
		{
			base.PopulateADOMDProperties();
			// State 1 is ADO's open state; for a closed cellset Axes, FilterAxis and Cells are
			// left as the base set them.
			if (1 == this.ADOMDCellSet.State)
			{
				base.Axes = new BIAxisCollection(this.ADOMDCellSet.Axes, this.BICellSetObject);
				// A cellset may have no slicer, so FilterAxis is only wrapped when present.
				if (this.ADOMDCellSet.FilterAxis != null)
				{
					base.FilterAxis = new BIAxis(this.ADOMDCellSet.FilterAxis, this.BICellSetObject);
				}
				base.Cells = new BICellCollection(this.ADOMDCellSet, this.BICellSetObject);
			}
		}
		internal override void Close()
		{
			base.Close();
			this.ADOMDCellSet.Close();
		}
	}
}
