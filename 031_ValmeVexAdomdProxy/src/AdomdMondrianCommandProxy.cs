/*
 * Specialises the ADOMD.NET command for a Mondrian source by replacing the generic Execute with
 * the typed ExecuteCellSet or ExecuteReader call chosen by bForCells. All construction, connection
 * handling and cleanup come from AdomdClientV9CommandProxy.
 */
using Microsoft.AnalysisServices.AdomdClient;
namespace ValmeVex.AdomdProxy
{
	internal class AdomdMondrianCommandProxy : AdomdClientV9CommandProxy
	{
		internal AdomdMondrianCommandProxy(BICubeDef oBICubeDef) : this(null, oBICubeDef)
		{
		}
		internal AdomdMondrianCommandProxy(string strCommandText, BICubeDef oBICubeDef) : this(strCommandText, null, oBICubeDef)
		{
		}
		internal AdomdMondrianCommandProxy(string strCommandText, BIConnection oBIConnection, BICubeDef oBICubeDef) : base(strCommandText, oBIConnection, oBICubeDef)
		{
		}
		internal override object Execute(bool bForCells)
		{
			object result = null;
			// Unlike the parent's Execute there is no catch here, so a server error reaches the
			// caller instead of becoming null.
			if (bForCells)
			{
				CellSet oADOMDCellSet = this.AdomdClientCommand.ExecuteCellSet();
				result = new BICellSet(oADOMDCellSet, this.Connection, this.BICubeDefObject);
			}
			else
			{
				AdomdDataReader oDataReaderObject = this.AdomdClientCommand.ExecuteReader();
				result = new BIAdomdDataReader(oDataReaderObject);
			}
			return result;
		}
	}
}
