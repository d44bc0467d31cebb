/*
 * Wraps an ADODB.Field as a property of a BIMember, filling Name and Value from the field after
 * the base class populates its own properties.
 */
using System;

namespace ValmeVex.AdomdProxy
{
    internal class ADODBMemberPropertyProxy :ADOMDMemberPropertyBase
    {
        private ADODB.Field ADODBField
        {
            get
            {
                return (ADODB.Field)ADOMDObject;
            }
        }

        internal ADODBMemberPropertyProxy(object oADOMDMemberProperty, BIMember oParentBIMember) 
                                            : base(oADOMDMemberProperty, oParentBIMember)
        {
        }
        
        internal override void PopulateADOMDProperties()
        {
            // The base population runs first, then Name and Value are set from the field.
            base.PopulateADOMDProperties();

            Name = ADODBField.Name;
            // A database null in the field becomes a plain null.
            Value = (DBNull.Value != ADODBField.Value)? ADODBField.Value : null;
        }
    }
}
