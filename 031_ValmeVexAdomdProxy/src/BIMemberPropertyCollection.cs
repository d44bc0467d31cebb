/*
 * Loads a member's properties by querying the members schema rowset for that one member, treating
 * every column from index 22 onward as a property. ADOMDDBV8 reads ADODB Fields and wraps each
 * field. The ADOMD.NET back ends copy each column name and value into a row of a private
 * two-column table and wrap that row. Loading happens through the integer indexer or ReadAllData,
 * while the string indexer only scans items already present.
 */
using ADODB;
using Microsoft.AnalysisServices.AdomdClient;
using System;

namespace ValmeVex.AdomdProxy
{
	public class BIMemberPropertyCollection : BICollectionBase<BIMemberProperty>
	{
		private BIMember _oParentBIMember;

		private object _oADOMDMemberPropertyCollection;

		public BIMemberProperty this[int index]
		{
			get
			{
				// Forces a full load before indexing.
				ReadAllData(false);
				return IndexedCollection[index];
			}
		}

		public BIMemberProperty this[string index]
		{
			get
			{
				BIMemberProperty result = null;
				// A linear, case-sensitive match on Name over the items already present. It does
				// not trigger a load itself, and returns null when nothing matches.
				foreach (BIMemberProperty item in IndexedCollection)
				{
					if (item.Name.Equals(index))
					{
						return item;
					}
				}
				return result;
			}
		}

		internal BIMemberPropertyCollection(object oADOMDMemberPropertyCollection, BIMember oParentBIMember)
		{
			_oParentBIMember = oParentBIMember;
			AdomdType = oParentBIMember.AdomdType;
			_oADOMDMemberPropertyCollection = oADOMDMemberPropertyCollection;
		}

		protected override int ReadAllData(bool bCountOnly)
		{
			if (AllDataLoaded)
			{
				return Count;
			}
			int num = base.ReadAllData(bCountOnly);
			BIMemberProperty bIMemberProperty = null;
			object memberPropertiesRecordSet = GetMemberPropertiesRecordSet(_oParentBIMember.UniqueName, null);
			if (AdomdTypeEnum.ADOMDDBV8 == AdomdType)
			{
				// The count is rows times property columns: one row with 25 fields gives 1 × (25 −
				// 22) = 3.
				num = ((Recordset)memberPropertiesRecordSet).RecordCount * (((Recordset)memberPropertiesRecordSet).Fields.Count - 22);
				if (!bCountOnly)
				{
					while (!((Recordset)memberPropertiesRecordSet).EOF)
					{
						for (int i = 22; i < ((Recordset)memberPropertiesRecordSet).Fields.Count; i++)
						{
							// A property name that is already cached, as when several rows share
							// columns, is added only once.
							if (!KeyedCollection.ContainsKey(((Recordset)memberPropertiesRecordSet).Fields[i].Name))
							{
								bIMemberProperty = new BIMemberProperty(((Recordset)memberPropertiesRecordSet).Fields[i], _oParentBIMember);
								AddCollectionItem(bIMemberProperty.Name, bIMemberProperty);
							}
						}
						((Recordset)memberPropertiesRecordSet).MoveNext();
					}
				}
				((Recordset)memberPropertiesRecordSet).Close();
				memberPropertiesRecordSet = null;
			}
			else if (AdomdType == AdomdTypeEnum.AdomdClientV9 || AdomdType == AdomdTypeEnum.Mondrian)
			{
				// Same formula, but the column count is read from the first row, so this branch
				// needs at least one row.
				num = ((System.Data.DataRowCollection)memberPropertiesRecordSet).Count * (((System.Data.DataRowCollection)memberPropertiesRecordSet)[0].Table.Columns.Count - 22);
				if (!bCountOnly)
				{
					// Every copied name and value becomes its own row in this table, so each
					// wrapper holds a row with just its own property.
					System.Data.DataTable dataTable = new System.Data.DataTable();
					dataTable.Columns.Add("Name", typeof(string));
					dataTable.Columns.Add("Value", typeof(object));
					foreach (System.Data.DataRow item in (System.Data.DataRowCollection)memberPropertiesRecordSet)
					{
						for (int j = 22; j < item.Table.Columns.Count; j++)
						{
							if (!this.KeyedCollection.ContainsKey(item.Table.Columns[j].ColumnName))
							{
								System.Data.DataRow row = dataTable.Rows.Add(item.Table.Columns[j].ColumnName, item[j]);
								bIMemberProperty = new BIMemberProperty(row, _oParentBIMember);
								AddCollectionItem(item.Table.Columns[j].ColumnName, bIMemberProperty);
							}
						}
					}
				}
			}
			return num;
		}

		private object GetMemberPropertiesRecordSet(string strMemberUniqueName, string strPropertyName)
		{
			object result = null;
			BILevel parentLevel = _oParentBIMember.ParentLevel;
			// Twelve positional restrictions: the cube name goes in slot three, the level unique
			// name in slot six, the member unique name in slot nine, and 8 in slot twelve. All
			// other slots are unrestricted.
			object[] array = new object[12]
			{
				null,
				null,
				parentLevel.ParentHierarchy.ParentDimension.ParentBICubeDefObject.Name,
				null,
				null,
				parentLevel.UniqueName,
				null,
				null,
				_oParentBIMember.UniqueName,
				null,
				null,
				8
			};
			if (AdomdTypeEnum.ADOMDDBV8 == AdomdType)
			{
				result = ((ADODBConnectionProxy)parentLevel.BIConnectionObject.ADOMDBaseObject).GetSchemaRecordSet(SchemaEnum.adSchemaMembers, array);
			}
			else if (AdomdType == AdomdTypeEnum.AdomdClientV9 || AdomdType == AdomdTypeEnum.Mondrian)
			{
				AdomdConnection adomdConnection = (Microsoft.AnalysisServices.AdomdClient.AdomdConnection)((AdomdClientV9ConnectionProxy)parentLevel.BIConnectionObject.ADOMDBaseObject).ADOMDObject;
				System.Data.DataSet schemaDataSet = ((AdomdClientV9ConnectionProxy)parentLevel.BIConnectionObject.ADOMDBaseObject).GetSchemaDataSet(AdomdSchemaGuid.Members, array);
				// Only the rows of the first table are returned.
				result = schemaDataSet.Tables[0].Rows;
			}
			return result;
		}
	}
}
