/*
 * Wraps an ADODB.Property as a cell property of a BICell and exposes the stored object as that
 * type.
 */
namespace ValmeVex.AdomdProxy
{
    internal class ADODBCellPropertyProxy : ADOMDCellPropertyBase
    {
        private ADODB.Property ADOMDCellProperty
        {
            get
            {
                // An explicit cast, so a stored object of another type throws
                // InvalidCastException.
                return (ADODB.Property)ADOMDObject;
            }
        }

        internal ADODBCellPropertyProxy(object oADOMDCellProperty, BICell oParentBICell) : base(oADOMDCellProperty, oParentBICell)
        {
           
        }
    }
}
