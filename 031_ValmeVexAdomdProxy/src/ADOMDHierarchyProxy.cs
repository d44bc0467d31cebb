/*
 * Hierarchy proxy for the ADODB back end. Here the wrapped object is the Fields of one row, whose
 * columns are named as in the hierarchy schema rowset. Population copies four named columns into
 * the base's strings: DBNull becomes null, and any other value becomes its ToString text.
 */
using System;
using ADODB;

namespace ValmeVex.AdomdProxy
{
    internal class ADOMDHierarchyProxy : ADOMDHierarchyBase
    {
        #region internal properties

        private ADODB.Fields ADODBFields
        {
            get
            {
                return (ADODB.Fields)ADOMDObject;
            }
        }

        /// <summary>
        /// Built lazily on the first read and reused afterwards. Null goes in as the collection's
        /// first constructor argument, and the public hierarchy wrapper as its owner.
        /// </summary>
        internal override BILevelCollection Levels
        {
            get
            {
                if (BILevelCollectionObject == null)
                {
                    BILevelCollectionObject = new BILevelCollection(null, BIHierarchyObject);
                }
                return base.Levels;
            }
        }
        #endregion

        #region ctors

        internal ADOMDHierarchyProxy(BIHierarchy oBIHierarchy, object oADOMDHierarchy, BIDimension oParentBIDimension)
            : base(oBIHierarchy, oADOMDHierarchy, oParentBIDimension)
        {

        }
        #endregion

        #region methods

        internal override void PopulateADOMDProperties()
        {
            base.PopulateADOMDProperties();
            // Each column is indexed twice, once for the DBNull test and once to read the value.
            Name = ((DBNull.Value != ADODBFields["HIERARCHY_NAME"].Value) ? ADODBFields["HIERARCHY_NAME"].Value.ToString() : null);
            Caption = ((DBNull.Value != ADODBFields["HIERARCHY_CAPTION"].Value) ? ADODBFields["HIERARCHY_CAPTION"].Value.ToString() : null);
            Description = ((DBNull.Value != ADODBFields["DESCRIPTION"].Value) ? ADODBFields["DESCRIPTION"].Value.ToString() : null);
            UniqueName = ((DBNull.Value != ADODBFields["HIERARCHY_UNIQUE_NAME"].Value) ? ADODBFields["HIERARCHY_UNIQUE_NAME"].Value.ToString() : null);
        }
        #endregion
    }//end of class
}//end of namespace

//end of file
