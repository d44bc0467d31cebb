/*
 * Lazily loaded collection of a dimension's hierarchies, cached by unique name in the base's keyed
 * and indexed stores. For ADOMDDBV8 it queries the OLAP hierarchies schema rowset through the
 * ADODB connection proxy; for AdomdClientV9 and Mondrian it walks the ADOMD.NET Cubes, Dimensions
 * and Hierarchies objects by name. A lookup by name fetches and caches one hierarchy, while
 * indexed access or a full read loads everything not already cached.
 */
using ADODB;
using Microsoft.AnalysisServices.AdomdClient;
using System;
using System.Collections;
namespace ValmeVex.AdomdProxy
{
	public class BIHierarchyCollection : BICollectionBase<BIHierarchy>
	{
		private BIDimension _oParentBIDimension;
		private object _oADOMDHierarchyCollection;
		public new BIHierarchy this[int index]
		{
			get
			{
				// Positional access forces a full load first, because single lookups fill the
				// cache in arbitrary order.
				ReadAllData(false);
				return base.IndexedCollection[index];
			}
		}
		public new BIHierarchy this[string index]
		{
			get
			{
				BIHierarchy bIHierarchy = null;
				// The cache is keyed by unique name, so only a unique name finds a cached entry;
				// other strings trigger a fresh fetch.
				if (!base.KeyedCollection.ContainsKey(index))
				{
					if (base.AdomdType == AdomdTypeEnum.ADOMDDBV8)
					{
						// Schema restrictions are positional: catalog, schema, cube, dimension
						// unique name, hierarchy name, hierarchy unique name; the requested name
						// goes in the last slot.
						object[] restrictions = new object[]
						{
							this._oParentBIDimension.BICubeDefObject.BIConnectionObject.Database,
							null,
							this._oParentBIDimension.BICubeDefObject.Name,
							this._oParentBIDimension.UniqueName,
							null,
							index
						};
						Recordset schemaRecordSet = ((ADODBConnectionProxy)this._oParentBIDimension.BICubeDefObject.BIConnectionObject.ADOMDBaseObject).GetSchemaRecordSet(SchemaEnum.adSchemaHierarchies, restrictions);
						while (!schemaRecordSet.EOF)
						{
							// If several rows match, the last row's hierarchy is kept; if none
							// match, null is returned and nothing is cached.
							bIHierarchy = new BIHierarchy(schemaRecordSet.Fields, this._oParentBIDimension);
							schemaRecordSet.MoveNext();
						}
						schemaRecordSet.Close();
						schemaRecordSet = null;
					}
					else if (base.AdomdType == AdomdTypeEnum.AdomdClientV9 || AdomdTypeEnum.Mondrian == base.AdomdType)
					{
						string[] array = index.Split(new char[]
						{
							'.'
						});
						// Example: Mondrian with "[Time].[Calendar]" strips every bracket and
						// gives "Time.Calendar"; any other case keeps the last dot-separated part,
						// so "[Time].[Calendar]" gives "Calendar".
						if (index.StartsWith("[") && base.AdomdType == AdomdTypeEnum.Mondrian)
						{
							index = index.Replace("[", "").Replace("]", "");
						}
						else
						{
							index = array[array.Length - 1].Replace("[", "").Replace("]", "");
						}
						// The client's Hierarchies indexer takes the plain name, looked up under
						// the parent cube and dimension by name.
						bIHierarchy = new BIHierarchy(((AdomdConnection)this._oParentBIDimension.BIConnectionObject.ADOMDConnectionObject).Cubes[this._oParentBIDimension.ParentBICubeDefObject.Name].Dimensions[this._oParentBIDimension.Name].Hierarchies[index], this._oParentBIDimension);
					}
					if (bIHierarchy != null)
					{
						// New items are stored under their unique name, not the lookup string, so
						// a later lookup by the same short name misses the cache.
						base.AddCollectionItem(bIHierarchy.UniqueName, bIHierarchy);
					}
				}
				else
				{
					bIHierarchy = base.KeyedCollection[index];
				}
				return bIHierarchy;
			}
		}
		internal BIHierarchyCollection(object oADOMDHierarchyCollection, BIDimension oParentBIDimension)
		{
			this._oADOMDHierarchyCollection = oADOMDHierarchyCollection;
			this._oParentBIDimension = oParentBIDimension;
			base.AdomdType = oParentBIDimension.AdomdType;
		}
		protected override int ReadAllData(bool bCountOnly)
		{
			// Once everything is loaded, the cached count is returned without contacting the
			// server.
			if (base.AllDataLoaded)
			{
				return base.Count;
			}
			// The base result is replaced below by the server count for either supported type.
			int num = base.ReadAllData(bCountOnly);
			// Same positional restrictions as the single lookup, but without a hierarchy name, so
			// all hierarchies of the dimension are returned.
			object[] restrictions = new object[]
			{
				this._oParentBIDimension.BICubeDefObject.BIConnectionObject.Database,
				null,
				this._oParentBIDimension.BICubeDefObject.Name,
				this._oParentBIDimension.UniqueName,
				null,
				null
			};
			if (AdomdTypeEnum.ADOMDDBV8 == base.AdomdType)
			{
				Recordset schemaRecordSet = ((ADODBConnectionProxy)this._oParentBIDimension.BICubeDefObject.BIConnectionObject.ADOMDBaseObject).GetSchemaRecordSet(SchemaEnum.adSchemaHierarchies, restrictions);
				num = schemaRecordSet.RecordCount;
				// With bCountOnly only the count is taken and nothing is cached.
				if (!bCountOnly)
				{
					while (!schemaRecordSet.EOF)
					{
						// Hierarchies already cached by a single lookup are skipped so the keyed
						// store gets no duplicate key.
						if (!base.KeyedCollection.ContainsKey(schemaRecordSet.Fields["HIERARCHY_UNIQUE_NAME"].Value.ToString()))
						{
							BIHierarchy bIHierarchy = new BIHierarchy(schemaRecordSet.Fields, this._oParentBIDimension);
							base.AddCollectionItem(bIHierarchy.UniqueName, bIHierarchy);
						}
						schemaRecordSet.MoveNext();
					}
				}
				schemaRecordSet.Close();
				schemaRecordSet = null;
			}
			else if (base.AdomdType == AdomdTypeEnum.AdomdClientV9 || AdomdTypeEnum.Mondrian == base.AdomdType)
			{
				// The client path resolves the hierarchy collection twice, once for Count and once
				// to enumerate.
				num = ((AdomdConnection)this._oParentBIDimension.BIConnectionObject.ADOMDConnectionObject).Cubes[this._oParentBIDimension.ParentBICubeDefObject.Name].Dimensions[this._oParentBIDimension.Name].Hierarchies.Count;
				if (!bCountOnly)
				{
					IEnumerator enumerator = ((AdomdConnection)this._oParentBIDimension.BIConnectionObject.ADOMDConnectionObject).Cubes[this._oParentBIDimension.ParentBICubeDefObject.Name].Dimensions[this._oParentBIDimension.Name].Hierarchies.GetEnumerator();
					while (enumerator.MoveNext())
					{
						Hierarchy hierarchy = (Hierarchy)enumerator.Current;
						if (!base.KeyedCollection.ContainsKey(hierarchy.UniqueName))
						{
							BIHierarchy bIHierarchy2 = new BIHierarchy(hierarchy, this._oParentBIDimension);
							base.AddCollectionItem(bIHierarchy2.UniqueName, bIHierarchy2);
						}
					}
				}
			}
			return num;
		}
	}
}
