/*
 * Lazily loaded collection of a hierarchy's levels, cached by unique name in the base's keyed and
 * indexed stores. For ADOMDDBV8 it queries the OLAP levels schema rowset through the ADODB
 * connection proxy; for AdomdClientV9 and Mondrian it walks the ADOMD.NET Cubes, Dimensions,
 * Hierarchies and Levels objects by name. A lookup by name fetches and caches one level, while
 * indexed access or a full read loads every level not yet cached.
 */
using ADODB;
using Microsoft.AnalysisServices.AdomdClient;
using System;
using System.Collections;
namespace ValmeVex.AdomdProxy
{
	public class BILevelCollection : BICollectionBase<BILevel>
	{
		private BIHierarchy _oParentBIHierarchy;
		private object _oADOMDLevelCollection;
		internal BILevelCollection(object oADOMDLevelCollection, BIHierarchy oParentBIHierarchy)
		{
			this._oParentBIHierarchy = oParentBIHierarchy;
			this._oADOMDLevelCollection = oADOMDLevelCollection;
			base.AdomdType = oParentBIHierarchy.AdomdType;
		}
		public new BILevel this[int index]
		{
			get
			{
				// Positional access forces a full load first, so indexes always refer to the
				// complete set.
				ReadAllData(false);
				return base.IndexedCollection[index];
			}
		}
		public new BILevel this[string index]
		{
			get
			{
				BILevel bILevel = null;
				// The cache is keyed by unique name, so only a unique name finds a cached entry;
				// other strings trigger a fresh fetch.
				if (!base.KeyedCollection.ContainsKey(index))
				{
					if (base.AdomdType == AdomdTypeEnum.ADOMDDBV8)
					{
						// Positional restrictions: catalog, schema, cube, dimension unique name,
						// hierarchy unique name, level name, level unique name; the requested name
						// fills the last slot.
						object[] restrictions = new object[]
						{
							this._oParentBIHierarchy.BIConnectionObject.Database,
							null,
							this._oParentBIHierarchy.ParentDimension.BICubeDefObject.Name,
							this._oParentBIHierarchy.ParentDimension.UniqueName,
							this._oParentBIHierarchy.UniqueName,
							null,
							index
						};
						Recordset schemaRecordSet = ((ADODBConnectionProxy)this._oParentBIHierarchy.BIConnectionObject.ADOMDBaseObject).GetSchemaRecordSet(SchemaEnum.adSchemaLevels, restrictions);
						while (!schemaRecordSet.EOF)
						{
							// If several rows match, the last row's level is kept; with no match
							// the result is null and nothing is cached.
							bILevel = new BILevel(schemaRecordSet.Fields, this._oParentBIHierarchy);
							schemaRecordSet.MoveNext();
						}
						schemaRecordSet.Close();
						schemaRecordSet = null;
					}
					else if (base.AdomdType == AdomdTypeEnum.AdomdClientV9 || base.AdomdType == AdomdTypeEnum.Mondrian)
					{
						string[] array = index.Split(new char[]
						{
							'.'
						});
						// Example: "[Time].[Calendar].[Year]" gives last part "[Year]"; splitting
						// that again and removing brackets gives "Year", the plain name the
						// client's Levels indexer expects.
						string text = array[array.Length - 1];
						index = text.Split(new char[]
						{
							'.'
						})[0].Replace("[", "").Replace("]", "");
						// The level is found under the parent hierarchy, dimension and cube, each
						// looked up by name rather than unique name.
						bILevel = new BILevel(((AdomdConnection)this._oParentBIHierarchy.BIConnectionObject.ADOMDConnectionObject).Cubes[this._oParentBIHierarchy.ParentDimension.ParentBICubeDefObject.Name].Dimensions[this._oParentBIHierarchy.ParentDimension.Name].Hierarchies[this._oParentBIHierarchy.Name].Levels[index], this._oParentBIHierarchy);
					}
					if (bILevel != null)
					{
						// Stored under its unique name rather than the lookup string.
						base.AddCollectionItem(bILevel.UniqueName, bILevel);
					}
				}
				else
				{
					bILevel = base.KeyedCollection[index];
				}
				return bILevel;
			}
		}
		protected override int ReadAllData(bool bCountOnly)
		{
			// Once all levels are loaded, the cached count is returned with no server round trip.
			if (base.AllDataLoaded)
			{
				return base.Count;
			}
			// The base result is overwritten by the server count for either supported type.
			int num = base.ReadAllData(bCountOnly);
			if (base.AdomdType == AdomdTypeEnum.ADOMDDBV8)
			{
				// Same restrictions as the single lookup, with both level slots null, so every
				// level of the hierarchy is returned.
				object[] restrictions = new object[]
				{
					this._oParentBIHierarchy.BIConnectionObject.Database,
					null,
					this._oParentBIHierarchy.ParentDimension.BICubeDefObject.Name,
					this._oParentBIHierarchy.ParentDimension.UniqueName,
					this._oParentBIHierarchy.UniqueName,
					null,
					null
				};
				Recordset schemaRecordSet = ((ADODBConnectionProxy)this._oParentBIHierarchy.BIConnectionObject.ADOMDBaseObject).GetSchemaRecordSet(SchemaEnum.adSchemaLevels, restrictions);
				num = schemaRecordSet.RecordCount;
				// With bCountOnly only the count is read and nothing is cached.
				if (!bCountOnly)
				{
					while (!schemaRecordSet.EOF)
					{
						// Levels already fetched by a single lookup are skipped so the keyed store
						// gets no duplicate key.
						if (!base.KeyedCollection.ContainsKey(schemaRecordSet.Fields["LEVEL_UNIQUE_NAME"].Value.ToString()))
						{
							BILevel bILevel = new BILevel(schemaRecordSet.Fields, this._oParentBIHierarchy);
							base.AddCollectionItem(bILevel.UniqueName, bILevel);
						}
						schemaRecordSet.MoveNext();
					}
				}
				schemaRecordSet.Close();
				schemaRecordSet = null;
			}
			else if (base.AdomdType == AdomdTypeEnum.AdomdClientV9 || base.AdomdType == AdomdTypeEnum.Mondrian)
			{
				// The client path resolves the Levels collection twice, once for Count and once to
				// enumerate.
				num = ((AdomdConnection)this._oParentBIHierarchy.BIConnectionObject.ADOMDConnectionObject).Cubes[this._oParentBIHierarchy.ParentDimension.ParentBICubeDefObject.Name].Dimensions[this._oParentBIHierarchy.ParentDimension.Name].Hierarchies[this._oParentBIHierarchy.Name].Levels.Count;
				if (!bCountOnly)
				{
					IEnumerator enumerator = ((AdomdConnection)this._oParentBIHierarchy.BIConnectionObject.ADOMDConnectionObject).Cubes[this._oParentBIHierarchy.ParentDimension.ParentBICubeDefObject.Name].Dimensions[this._oParentBIHierarchy.ParentDimension.Name].Hierarchies[this._oParentBIHierarchy.Name].Levels.GetEnumerator();
					while (enumerator.MoveNext())
					{
						Level level = (Level)enumerator.Current;
						if (!base.KeyedCollection.ContainsKey(level.UniqueName))
						{
							BILevel bILevel2 = new BILevel(level, this._oParentBIHierarchy);
							base.AddCollectionItem(bILevel2.UniqueName, bILevel2);
						}
					}
				}
			}
			return num;
		}
	}
}
