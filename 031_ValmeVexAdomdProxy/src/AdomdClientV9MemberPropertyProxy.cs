using System;
using System.Data;
using Microsoft.AnalysisServices.AdomdClient;

namespace ValmeVex.AdomdProxy
{
    /// <summary>
    /// Proxy around AdomdClient ADOMD Object Model for MemberProperty
    /// </summary>
    internal class AdomdClientV9MemberPropertyProxy : ADOMDMemberPropertyBase
    {
        # region Private Properties

        /// <summary>
        /// Property representing an ADOMD.NET Member Property
        /// </summary>
        private DataRow ADOMDMemberPropertyDataRow
        {
            get
            {
                // The wrapped object must be a DataRow with "Name" and "Value" columns. Anything
                // else fails here with InvalidCastException, or with ArgumentException when the
                // row is indexed.
                return (System.Data.DataRow)this.ADOMDObject;
            }
        }

        # endregion

        #region Constructors

        /// <summary>
        /// AdomdClient ADOMD Object Model Specific Constructor
        /// </summary>
        /// <param name="oADOMDMemberProperty">ADOMD.NET Member Property</param>
        /// <param name="oParentBIMember">Parent BIMember object</param>
        internal AdomdClientV9MemberPropertyProxy(object oADOMDMemberProperty, BIMember oParentBIMember)
            :base(oADOMDMemberProperty, oParentBIMember)
        {
        }
        #endregion

        #region Product Specific Methods

        /// <summary>
        /// Populates the ADOMD.NET Member Property corresponding to the Generic Member Property
        /// </summary>
        internal override void PopulateADOMDProperties()
        {
            base.PopulateADOMDProperties();

            // DBNull.ToString gives an empty string, so a missing name becomes an empty Name
            // rather than throwing.
            this.Name = this.ADOMDMemberPropertyDataRow["Name"].ToString();
            // Value keeps the raw cell object, including DBNull, with no conversion.
            this.Value = this.ADOMDMemberPropertyDataRow["Value"];
        }
        #endregion
    }
}
