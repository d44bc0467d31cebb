/*
 * Copies an ADOMD COM axis's name and positions into the wrapper, then hands the COM axis to the
 * release helper, so the axis is read once, inside PopulateADOMDProperties.
 */
using ADOMD;

namespace ValmeVex.AdomdProxy
{
	internal class ADOMDAxisProxy : ADOMDAxisBase
	{
		private Axis ADOMDAxis => (Axis)ADOMDObject;

		internal ADOMDAxisProxy(BIAxis oBIAxis, object oADOMDAxis, BICellSet oParentCellSet)
			: base(oBIAxis, oADOMDAxis, oParentCellSet)
		{
		}

		internal override void PopulateADOMDProperties()
		{
			base.PopulateADOMDProperties();
			Name = ADOMDAxis.Name;
			Positions = new BIPositionCollection(ADOMDAxis.Positions, BIAxisObject);
			ValmeVex.Utility.InteropServicesHelper.ReleaseComObject(ADOMDAxis);
		}
	}
}
