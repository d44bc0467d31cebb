/*
 * Wraps an ADODB field as a named property. The base stores the field as the wrapped object, and
 * population copies the field's name and value, turning a database null into a null reference.
 */
using System;
using ADODB;
using System.Data;

namespace ValmeVex.AdomdProxy
{
    internal class ADODBPropertyProxy : ADOMDPropertyBase
    {
        #region internal properties

        private ADODB.Field ADODBField
        {
            get
            {
                // The cast expects the property value given to the constructor to be an
                // ADODB.Field; any other object throws InvalidCastException.
                return (ADODB.Field)base.ADOMDObject;
            }
        }
         
        #endregion

        #region ctors

        internal ADODBPropertyProxy(string strPropertyName, object oPropertyValue, BIProxyManagerBase oParentBIObject)
            : base(strPropertyName, oPropertyValue, oParentBIObject) 
        {
        }

        #endregion

        #region methods

        internal override void PopulateADOMDProperties()
        {
            base.PopulateADOMDProperties();
            this.Name = ADODBField.Name;
            this.Value = ((System.DBNull.Value != ADODBField.Value) ? ADODBField.Value : null);
        }
        #endregion
    }//end of class
}//end of namepsace

//end of file
