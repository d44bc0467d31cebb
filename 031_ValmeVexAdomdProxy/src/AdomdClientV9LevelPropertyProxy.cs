/*
 * Fills a level property wrapper from a DataRow of a schema result, which serves as the underlying
 * object for the ADOMD.NET-style back ends.
 */
using ADODB;
using Microsoft.AnalysisServices.AdomdClient;
using System.Data;

namespace ValmeVex.AdomdProxy
{
	internal class AdomdClientV9LevelPropertyProxy : ADOMDLevelPropertyBase
	{
		private DataRow ADOMDLevelPropertyDataRow => (DataRow)ADOMDObject;

		internal AdomdClientV9LevelPropertyProxy(BILevelProperty oBILevelProperty, object oADOMDLevelProperty, BILevel oParentBILevel)
			: base(oBILevelProperty, oADOMDLevelProperty, oParentBILevel)
		{
		}

		internal override void PopulateADOMDProperties()
		{
			base.PopulateADOMDProperties();
			// DBNull values become empty strings through ToString, not null as in the ADODB
			// dimension proxy.
			Name = ADOMDLevelPropertyDataRow["PROPERTY_NAME"].ToString();
			Caption = ADOMDLevelPropertyDataRow["PROPERTY_CAPTION"].ToString();
			Description = ADOMDLevelPropertyDataRow["DESCRIPTION"].ToString();
		}
	}
}
