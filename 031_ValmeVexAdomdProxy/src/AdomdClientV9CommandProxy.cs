/*
 * Adapts an ADOMD.NET AdomdCommand to the shared command base, so callers can set text and
 * connection and run it as a cellset, a data reader or a non-query. The constructors chain down to
 * the three-argument one, which creates the AdomdCommand and only then attaches the connection.
 * CleanUp disposes the client command before base cleanup.
 */
using Microsoft.AnalysisServices.AdomdClient;
namespace ValmeVex.AdomdProxy
{
	internal class AdomdClientV9CommandProxy : ADOMDCommandBase
	{
		protected AdomdCommand AdomdClientCommand
		{
			get
			{
				return (AdomdCommand)this.ADOMDObject;
			}
		}
		internal override string CommandText
		{
			get
			{
				return this.AdomdClientCommand.CommandText;
			}
			set
			{
				this.AdomdClientCommand.CommandText = value;
			}
		}
		/// <summary>
		/// Only the setter is overridden; the getter comes from the base, so both sides record the
		/// same BIConnection.
		/// </summary>
		internal override BIConnection Connection
		{
			set
			{
				base.Connection = value;
				if (value != null)
				{
					// A null connection is stored in the base but leaves the client command's
					// existing connection untouched.
					this.AdomdClientCommand.Connection = (AdomdConnection)value.ADOMDConnectionObject;
				}
			}
		}
		internal AdomdClientV9CommandProxy(BICubeDef oBICubeDef) : this(null, oBICubeDef)
		{
		}
		internal AdomdClientV9CommandProxy(string strCommandText, BICubeDef oBICubeDef) : this(strCommandText, null, oBICubeDef)
		{
		}
		internal AdomdClientV9CommandProxy(string strCommandText, BIConnection oBIConnection, BICubeDef oBICubeDef) : base(strCommandText, oBIConnection, oBICubeDef)
		{
			// The command must exist before the Connection setter below runs, because that setter
			// writes through AdomdClientCommand.
			base.ADOMDObject = new AdomdCommand(strCommandText);
			this.Connection = oBIConnection;
		}
		internal override void CleanUp()
		{
			this.AdomdClientCommand.Dispose();
			base.CleanUp();
		}
		internal override BICellSet ExecuteCellSet()
		{
			return new BICellSet(this.AdomdClientCommand.ExecuteCellSet(), this.Connection, this.BICubeDefObject);
		}
		internal override object Execute(bool bForCells)
		{
			object bIAdomdDataReader = null;
			object obj = null;
			try
			{
				// AdomdCommand.Execute returns either a CellSet or a data reader, so the result is
				// typed object and wrapped according to bForCells.
				obj = this.AdomdClientCommand.Execute();
			}
			catch
			{
				// Any exception from the server is swallowed here, so callers see null instead of
				// an error.
				return null;
			}
			if (bForCells)
			{
				bIAdomdDataReader = new BICellSet(obj, this.Connection, this.BICubeDefObject);
			}
			else
			{
				// With bForCells false, a result that is neither an AdomdDataReader nor a
				// Recordset makes the BIAdomdDataReader constructor throw.
				bIAdomdDataReader = new BIAdomdDataReader(obj);
			}
			return bIAdomdDataReader;
		}
		internal override int ExecuteNonQuery()
		{
			return this.AdomdClientCommand.ExecuteNonQuery();
		}
	}
}
