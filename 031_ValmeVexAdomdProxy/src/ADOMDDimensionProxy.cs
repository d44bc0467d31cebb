/*
 * Fills a dimension wrapper from one record of an ADODB dimensions schema rowset, whose Fields
 * collection serves as the underlying object. Attribute hierarchies are not offered on this back
 * end; reading them throws.
 */
using System;
using ADODB;

namespace ValmeVex.AdomdProxy
{
	internal class ADOMDDimensionProxy : ADOMDDimensionBase
	{
		private Fields ADODBFields => (Fields)ADOMDObject;

		internal override BIHierarchyCollection AttributeHierarchies => throw new Exception("ADOMDDimensionProxy.AttributeHierarchies not supported.");

		internal ADOMDDimensionProxy(BIDimension oBIDimension, object oADOMDDimension, BICubeDef oParentBICubeDef)
			: base(oBIDimension, oADOMDDimension, oParentBICubeDef)
		{
		}

		internal override void PopulateADOMDProperties()
		{
			base.PopulateADOMDProperties();
			// Each field maps DBNull to null rather than to an empty string. Any other value is
			// stored through ToString.
			Name = ((DBNull.Value != ADODBFields["DIMENSION_NAME"].Value) ? ADODBFields["DIMENSION_NAME"].Value.ToString() : null);
			Caption = ((DBNull.Value != ADODBFields["DIMENSION_CAPTION"].Value) ? ADODBFields["DIMENSION_CAPTION"].Value.ToString() : null);
			Description = ((DBNull.Value != ADODBFields["DESCRIPTION"].Value) ? ADODBFields["DESCRIPTION"].Value.ToString() : null);
			UniqueName = ((DBNull.Value != ADODBFields["DIMENSION_UNIQUE_NAME"].Value) ? ADODBFields["DIMENSION_UNIQUE_NAME"].Value.ToString() : null);
		}
	}
}
