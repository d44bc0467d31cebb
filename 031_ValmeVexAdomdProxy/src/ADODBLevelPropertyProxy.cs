/*
 * Wraps an ADODB Fields row describing a level property and copies its name, caption and
 * description columns into the shared base properties when populated.
 */
using ADODB;
using System;
namespace ValmeVex.AdomdProxy
{
	internal class ADODBLevelPropertyProxy : ADOMDLevelPropertyBase
	{
		private Fields ADODBFields
		{
			get
			{
				return (Fields)this.ADOMDObject;
			}
		}
		internal ADODBLevelPropertyProxy(BILevelProperty oBILevelProperty, object oADOMDLevelProperty, BILevel oParentBILevel) : base(oBILevelProperty, oADOMDLevelProperty, oParentBILevel)
		{
		}
		internal override void PopulateADOMDProperties()
		{
			base.PopulateADOMDProperties();
			// Each column is read twice, once to test and once to convert; a DBNull column becomes
			// null rather than an empty string.
			base.Name = ((System.DBNull.Value != this.ADODBFields["PROPERTY_NAME"].Value) ? this.ADODBFields["PROPERTY_NAME"].Value.ToString() : null);
			base.Caption = ((System.DBNull.Value != this.ADODBFields["PROPERTY_CAPTION"].Value) ? this.ADODBFields["PROPERTY_CAPTION"].Value.ToString() : null);
			base.Description = ((System.DBNull.Value != this.ADODBFields["DESCRIPTION"].Value) ? this.ADODBFields["DESCRIPTION"].Value.ToString() : null);
		}
	}
}
