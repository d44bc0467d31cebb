/*
 * Wraps an ADOMD COM member. PopulateADOMDProperties copies its scalar fields. GetParentLevel
 * resolves the level directly when the parent is a level. For a member reached through a cellset
 * position, it queries the levels schema rowset and walks the cube's dimension, hierarchy and
 * level collections instead. Member properties come from a lazily created collection with no
 * source object, and Parent is not available.
 */
using System;
using ADODB;
using ADOMD;
using Microsoft.AnalysisServices.AdomdClient;

namespace ValmeVex.AdomdProxy
{
	internal class ADOMDMemberProxy : ADOMDMemberBase
	{
		private ADOMD.Member ADOMDMember => (ADOMD.Member)ADOMDObject;

		internal override BIMemberPropertyCollection MemberProperties
		{
			get
			{
				// The collection is built on first access with a null source, so its contents come
				// from its own schema query rather than from the COM member.
				if (BIMemberPropertyCollectionObject == null)
				{
					BIMemberPropertyCollectionObject = new BIMemberPropertyCollection(null, BIMemberObject);
				}
				return base.MemberProperties;
			}
		}

		internal override BIMember Parent => throw new Exception("ADOMDMemberProxy.Parent not implemented yet.");

		internal ADOMDMemberProxy(BIMember oBIMember, object oADOMDMember, BIMemberParent oBIMemberParent)
			: base(oBIMember, oADOMDMember, oBIMemberParent)
		{
		}

		internal override void FetchAllProperties()
		{
		}

		internal override void PopulateADOMDProperties()
		{
			base.PopulateADOMDProperties();
			Name = ADOMDMember.Name;
			Description = ADOMDMember.Description;
			UniqueName = ADOMDMember.UniqueName;
			LevelDepth = ADOMDMember.LevelDepth;
			if (BIMemberParent.MemberParentTypeEnum.BILevel == BIMemberParentObject.MemberParentType)
			{
				// Type is set only under a level parent. The cast goes through int, so it depends
				// on the two enums sharing numeric values.
				Type = (Microsoft.AnalysisServices.AdomdClient.MemberTypeEnum)(int)ADOMDMember.Type;
			}
			LevelName = ADOMDMember.LevelName;
			Caption = ADOMDMember.Caption;
			ChildCount = ADOMDMember.ChildCount;
		}

		protected override BILevel GetParentLevel()
		{
			base.GetParentLevel();
			BILevel result = null;
			if (BIMemberParent.MemberParentTypeEnum.BIPosition == BIMemberParentObject.MemberParentType)
			{
				BIPosition bIPosition = (BIPosition)BIMemberParentObject;
				BICubeDef bICubeDefObject = bIPosition.ParentBIAxisObject.ParentBICellSetObject.BICubeDefObject;
				try
				{
					// Positional schema restrictions: the database goes in slot one, the cube name
					// in slot three, and LevelName in slot seven. LevelName is filled by
					// PopulateADOMDProperties. Null slots leave that column unrestricted.
					object[] array = new object[7]
					{
						bICubeDefObject.BIConnectionObject.Database,
						null,
						bICubeDefObject.Name,
						null,
						null,
						null,
						LevelName
					};
					Recordset schemaRecordSet = ((ADODBConnectionProxy)bICubeDefObject.BIConnectionObject.ADOMDBaseObject).GetSchemaRecordSet(SchemaEnum.adSchemaLevels, array);
					// Only the current (first) row of the result is read. Its three unique names
					// select the dimension, hierarchy and level from the cube definition.
					result = bICubeDefObject.Dimensions[schemaRecordSet.Fields["DIMENSION_UNIQUE_NAME"].Value.ToString()].Hierarchies[schemaRecordSet.Fields["HIERARCHY_UNIQUE_NAME"].Value.ToString()].Levels[schemaRecordSet.Fields["LEVEL_UNIQUE_NAME"].Value.ToString()];
					schemaRecordSet.Close();
					schemaRecordSet = null;
				}
				catch (Exception ex)
				{
					_ = ex.Message;
					// Any failure, including an empty result or an unknown name, surfaces as an
					// ArgumentException without the original message.
					throw new ArgumentException();
				}
			}
			else if (BIMemberParent.MemberParentTypeEnum.BILevel == BIMemberParentObject.MemberParentType)
			{
				result = (BILevel)BIMemberParentObject;
			}
			return result;
		}
	}
}
