/*
 * Runs command text against the ADODB/ADOMD COM back end. The text is stored on an ADODB Command,
 * but execution opens a new ADOMD Cellset or calls the connection's own Execute, each using the
 * connection's underlying COM object. Setting Connection also binds the COM command's
 * ActiveConnection. Both execute paths dereference Connection, so a connection must be assigned
 * before any Execute call.
 */
using ADODB;
using ADOMD;

namespace ValmeVex.AdomdProxy
{
	internal class ADODBCommandProxy : ADOMDCommandBase
	{
		private Command ADODBCommand => (Command)ADOMDObject;

		internal override string CommandText
		{
			get
			{
				return ADODBCommand.CommandText;
			}
			set
			{
				ADODBCommand.CommandText = value;
			}
		}

		internal override BIConnection Connection
		{
			set
			{
				base.Connection = value;
				if (value != null)
				{
					ADODBCommand.ActiveConnection = (Connection)Connection.ADOMDConnectionObject;
				}
			}
		}

		internal ADODBCommandProxy(BICubeDef oBICubeDef)
			: this(null, oBICubeDef)
		{
		}

		internal ADODBCommandProxy(string strCommandText, BICubeDef oBICubeDef)
			: this(strCommandText, null, oBICubeDef)
		{
		}

		internal ADODBCommandProxy(string strCommandText, BIConnection oBIConnection, BICubeDef oBICubeDef)
			: base(strCommandText, oBIConnection, oBICubeDef)
		{
			// The COM command must exist before the next two assignments, because ADODBCommand and
			// the Connection setter both cast ADOMDObject.
			ADOMDObject = new CommandClass();
			ADODBCommand.CommandText = strCommandText;
			Connection = oBIConnection;
		}

		internal override BICellSet ExecuteCellSet()
		{
			BICellSet result = null;
			Cellset cellset = new CellsetClass();
			// The Command object itself is not used here; the cellset is opened from CommandText
			// on the connection's underlying COM object.
			cellset.Open(CommandText, Connection.ADOMDConnectionObject);
			// A cellset whose State is not 1 yields null rather than a wrapper.
			if (1 == cellset.State)
			{
				result = new BICellSet(cellset, Connection, BICubeDefObject);
			}
			return result;
		}

		internal override object Execute(bool bForCells)
		{
			object result = null;
			if (bForCells)
			{
				result = ExecuteCellSet();
			}
			else
			{
				object pRecordsAffected;
				result = new BIAdomdDataReader(((Connection)Connection.ADOMDConnectionObject).Execute(CommandText, out pRecordsAffected, 1));
			}
			return result;
		}

		internal override int ExecuteNonQuery()
		{
			// Runs the text as a cellset and discards the result. The return value is always 1,
			// not an affected-row count.
			Execute(true);
			return 1;
		}
	}
}
