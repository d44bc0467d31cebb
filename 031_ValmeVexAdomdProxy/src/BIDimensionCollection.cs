/*
 * Lazily loads a cube's dimensions, either from the ADODB dimensions schema rowset or from the
 * ADOMD.NET cube's Dimensions, and keys them by unique name. The integer indexer loads everything
 * first, while the string indexer fetches a single dimension on a cache miss. ReadAllData skips
 * unique names already cached, so dimensions fetched one by one are not doubled. With bCountOnly
 * true it returns a count without building wrappers.
 */
using ADODB;
using Microsoft.AnalysisServices.AdomdClient;
using System;

namespace ValmeVex.AdomdProxy
{
	public class BIDimensionCollection : BICollectionBase<BIDimension>
	{
		private BICubeDef _oParentBICubeDef;

		private object _oADOMDDimensionCollection;

		public BIDimension this[int index]
		{
			get
			{
				// Forces a full load so the index refers to the complete list, not just names
				// fetched earlier.
				ReadAllData(false);
				return IndexedCollection[index];
			}
		}

		public BIDimension this[string index]
		{
			get
			{
				BIDimension bIDimension = null;
				// The cache check uses the key exactly as given, while items are stored under
				// their unique names. Only a unique-name key therefore hits the cache.
				if (!KeyedCollection.ContainsKey(index))
				{
					if (AdomdType == AdomdTypeEnum.ADOMDDBV8)
					{
						// Schema restrictions are positional: the database goes in the first slot,
						// the cube name in the third, and the given key in the fifth. Null slots
						// are unrestricted.
						object[] array = new object[5]
						{
							_oParentBICubeDef.BIConnectionObject.Database,
							null,
							_oParentBICubeDef.Name,
							null,
							index
						};
						object[] array2 = array;
						Recordset schemaRecordSet = ((ADODBConnectionProxy)_oParentBICubeDef.BIConnectionObject.ADOMDBaseObject).GetSchemaRecordSet(SchemaEnum.adSchemaDimensions, array2);
						while (!schemaRecordSet.EOF)
						{
							bIDimension = new BIDimension(schemaRecordSet.Fields, _oParentBICubeDef);
							AddCollectionItem(bIDimension.UniqueName, bIDimension);
							schemaRecordSet.MoveNext();
						}
						schemaRecordSet.Close();
						schemaRecordSet = null;
					}
					else if (AdomdType == AdomdTypeEnum.AdomdClientV9 || AdomdType == AdomdTypeEnum.Mondrian)
					{
						// Keeps only the last dot-separated part and strips the brackets, so
						// [Sales].[Product] becomes Product, then looks that name up in the cube's
						// Dimensions. A dot inside brackets also splits.
						string[] array3 = index.Split('.');
						index = array3[array3.Length - 1].Replace("[", "").Replace("]", "");
						bIDimension = new BIDimension(((Microsoft.AnalysisServices.AdomdClient.AdomdConnection)_oParentBICubeDef.BIConnectionObject.ADOMDConnectionObject).Cubes[_oParentBICubeDef.Name].Dimensions[index], _oParentBICubeDef);
					}
					if (bIDimension != null)
					{
						AddCollectionItem(bIDimension.UniqueName, bIDimension);
					}
				}
				else
				{
					bIDimension = KeyedCollection[index];
				}
				return bIDimension;
			}
		}

		internal BIDimensionCollection(object oADOMDDimensionCollection, BICubeDef oParentBICubeDef)
		{
			AdomdType = oParentBICubeDef.AdomdType;
			_oParentBICubeDef = oParentBICubeDef;
			_oADOMDDimensionCollection = oADOMDDimensionCollection;
		}

		protected override int ReadAllData(bool bCountOnly)
		{
			// Once everything has been loaded, the cached count is returned without a server call.
			if (AllDataLoaded)
			{
				return Count;
			}
			int num = base.ReadAllData(bCountOnly);
			BIDimension bIDimension = null;
			object[] array = new object[5]
			{
				_oParentBICubeDef.BIConnectionObject.Database,
				null,
				_oParentBICubeDef.Name,
				null,
				null
			};
			if (AdomdType == AdomdTypeEnum.ADOMDDBV8)
			{
				Recordset schemaRecordSet = ((ADODBConnectionProxy)_oParentBICubeDef.BIConnectionObject.ADOMDBaseObject).GetSchemaRecordSet(SchemaEnum.adSchemaDimensions, array);
				// The count is the recordset's RecordCount, taken before any wrapper is built.
				num = schemaRecordSet.RecordCount;
				if (!bCountOnly)
				{
					while (!schemaRecordSet.EOF)
					{
						// Rows whose unique name is already cached, for example by the string
						// indexer, are skipped.
						if (!KeyedCollection.ContainsKey(schemaRecordSet.Fields["DIMENSION_UNIQUE_NAME"].Value.ToString()))
						{
							bIDimension = new BIDimension(schemaRecordSet.Fields, _oParentBICubeDef);
							AddCollectionItem(bIDimension.UniqueName, bIDimension);
						}
						schemaRecordSet.MoveNext();
					}
				}
				schemaRecordSet.Close();
				schemaRecordSet = null;
			}
			else if (AdomdType == AdomdTypeEnum.AdomdClientV9 || AdomdType == AdomdTypeEnum.Mondrian)
			{
				// The cube is looked up by name on the live connection each time, and the count
				// comes from its Dimensions collection.
				num = ((Microsoft.AnalysisServices.AdomdClient.AdomdConnection)_oParentBICubeDef.BIConnectionObject.ADOMDConnectionObject).Cubes[_oParentBICubeDef.Name].Dimensions.Count;
				if (!bCountOnly)
				{
					foreach (Microsoft.AnalysisServices.AdomdClient.Dimension item in ((Microsoft.AnalysisServices.AdomdClient.AdomdConnection)_oParentBICubeDef.BIConnectionObject.ADOMDConnectionObject).Cubes[_oParentBICubeDef.Name].Dimensions)
					{
						if (!KeyedCollection.ContainsKey(item.UniqueName))
						{
							bIDimension = new BIDimension(item, _oParentBICubeDef);
							AddCollectionItem(bIDimension.UniqueName, bIDimension);
						}
					}
				}
			}
			return num;
		}
	}
}
