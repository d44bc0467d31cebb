/*
 * Proxy for one cell property. It reads Name and Value from the wrapped provider object by
 * property name through Utilities.GetProperty, so this class needs no compile-time type for that
 * object. It keeps the owning cell next to the wrapped object.
 */
using System;
using Microsoft.AnalysisServices;

namespace ValmeVex.AdomdProxy
{
    internal class ADOMDCellPropertyBase : ADOMDBase
    {
        #region private member

        private BICell _oParentBICell;
        private string _strName;
        private object _oValue;

        #endregion

        #region internal properties

        internal string Name
        {
            get
            {
                return _strName;
            }
        }

        internal object Value
        {
            get
            {
                return _oValue;
            }
        }

        #endregion

        #region ctors

        internal ADOMDCellPropertyBase(object oADOMDCellProperty, BICell oParentBICell)
            : base(oADOMDCellProperty)
        {
            _oParentBICell = oParentBICell;
        }
        #endregion

        #region methods

        internal override void PopulateADOMDProperties()
        {
            base.PopulateADOMDProperties();
            // The String cast lets null through, but throws InvalidCastException if the object's
            // Name is not a string.
            this._strName = (String)Utilities.GetProperty(ADOMDObject, "Name");
            this._oValue = Utilities.GetProperty(ADOMDObject, "Value");
        }
        #endregion

    }//end of class
}//end of namepsace

//end of file
