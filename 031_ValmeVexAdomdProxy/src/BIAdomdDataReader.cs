/*
 * Presents one forward-only reader interface over two row sources: an ADOMD.NET AdomdDataReader or
 * an ADODB Recordset. The constructor records which kind it was given, and every member switches
 * on that tag to call the matching API. Rows are consumed by calling Read before each row, then
 * GetValue or GetName by ordinal, and finally Close.
 */
using ADODB;
using Microsoft.AnalysisServices.AdomdClient;
using System;
namespace ValmeVex.AdomdProxy
{
	public class BIAdomdDataReader
	{
		private AdomdTypeEnum _eAdomdType;
		private object _oDataReaderObject;
		/// <summary>
		/// An ADODB Recordset is already on its first row when opened, so the first Read must not
		/// advance it.
		/// </summary>
		private bool _bIsFirstRead = true;
		private AdomdDataReader AdomdDataReaderObject
		{
			get
			{
				return (AdomdDataReader)this._oDataReaderObject;
			}
		}
		private Recordset ADODBRecordsetObject
		{
			get
			{
				return (Recordset)this._oDataReaderObject;
			}
		}
		public int FieldCount
		{
			get
			{
				int result = 0;
				switch (this._eAdomdType)
				{
				case AdomdTypeEnum.ADOMDDBV8:
					result = this.ADODBRecordsetObject.Fields.Count;
					break;
				case AdomdTypeEnum.AdomdClientV9:
				case AdomdTypeEnum.Mondrian:
					result = this.AdomdDataReaderObject.FieldCount;
					break;
				}
				return result;
			}
		}
		public bool IsClosed
		{
			get
			{
				bool result = false;
				switch (this._eAdomdType)
				{
				case AdomdTypeEnum.ADOMDDBV8:
					// For a Recordset, IsClosed always reports false.
					break;
				case AdomdTypeEnum.AdomdClientV9:
				case AdomdTypeEnum.Mondrian:
					result = this.AdomdDataReaderObject.IsClosed;
					break;
				default:
					result = false;
					break;
				}
				return result;
			}
		}
		internal BIAdomdDataReader(object oDataReaderObject)
		{
			if (oDataReaderObject is AdomdDataReader)
			{
				// Any AdomdDataReader is tagged AdomdClientV9, including one returned from a
				// Mondrian command; the Mondrian cases in the switches behave identically.
				this._eAdomdType = AdomdTypeEnum.AdomdClientV9;
			}
			else
			{
				if (!(oDataReaderObject is Recordset))
				{
					// Any other object type, including null, is rejected here, so later members
					// never see an unknown type.
					throw new Exception("BIAdomdDataReader constructor. Passed DataReader object not supported.");
				}
				this._eAdomdType = AdomdTypeEnum.ADOMDDBV8;
			}
			this._oDataReaderObject = oDataReaderObject;
		}
		public object GetValue(int iOrdinal)
		{
			object result = null;
			switch (this._eAdomdType)
			{
			case AdomdTypeEnum.ADOMDDBV8:
				result = this.ADODBRecordsetObject.Fields[iOrdinal].Value;
				break;
			case AdomdTypeEnum.AdomdClientV9:
			case AdomdTypeEnum.Mondrian:
				result = this.AdomdDataReaderObject.GetValue(iOrdinal);
				break;
			}
			return result;
		}
		public string GetName(int iOrdinal)
		{
			string result = null;
			switch (this._eAdomdType)
			{
			case AdomdTypeEnum.ADOMDDBV8:
				result = this.ADODBRecordsetObject.Fields[iOrdinal].Name;
				break;
			case AdomdTypeEnum.AdomdClientV9:
			case AdomdTypeEnum.Mondrian:
				result = this.AdomdDataReaderObject.GetName(iOrdinal);
				break;
			}
			return result;
		}
		public void Close()
		{
			switch (this._eAdomdType)
			{
			case AdomdTypeEnum.ADOMDDBV8:
				this.ADODBRecordsetObject.Close();
				break;
			case AdomdTypeEnum.AdomdClientV9:
			case AdomdTypeEnum.Mondrian:
				this.AdomdDataReaderObject.Close();
				break;
			}
		}
		public bool NextResult()
		{
			// A Recordset exposes one result set only, so NextResult returns false for it.
			bool result = false;
			switch (this._eAdomdType)
			{
			case AdomdTypeEnum.AdomdClientV9:
			case AdomdTypeEnum.Mondrian:
				result = this.AdomdDataReaderObject.NextResult();
				break;
			}
			return result;
		}
		public bool Read()
		{
			bool result = false;
			switch (this._eAdomdType)
			{
			case AdomdTypeEnum.ADOMDDBV8:
				// Example with two rows: the first Read leaves the cursor on row 1 and returns
				// true, the second moves to row 2 and returns true, and the third moves past the
				// end and returns false. For an empty recordset the first Read already finds EOF.
				if (!this._bIsFirstRead)
				{
					this.ADODBRecordsetObject.MoveNext();
				}
				else
				{
					this._bIsFirstRead = false;
				}
				result = !this.ADODBRecordsetObject.EOF;
				break;
			case AdomdTypeEnum.AdomdClientV9:
			case AdomdTypeEnum.Mondrian:
				result = this.AdomdDataReaderObject.Read();
				break;
			}
			return result;
		}
	}
}
