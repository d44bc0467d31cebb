/*
 * Adapts an ADOMD.Net Dimension to the shared dimension base. PopulateADOMDProperties copies the
 * dimension's name, caption, description and unique name into the base's fields. The
 * AttributeHierarchies override reads the server's major version before returning the base
 * collection.
 */
namespace ValmeVex.AdomdProxy
{
    using Microsoft.AnalysisServices.AdomdClient;
    using System;

    /// <summary>
    /// Class to wrap a Cube from ADOMD.Net 9
    /// </summary>
    internal class AdomdClientV9DimensionProxy : ADOMDDimensionBase
    {
        #region Private Properties
        /// <summary>
        /// Returns ADOMD.Net client dimension object
        /// </summary>
        private Microsoft.AnalysisServices.AdomdClient.Dimension ADOMDClientDimension
        {
            get
            {
                // Throws InvalidCastException if the wrapped object is not an AdomdClient
                // Dimension, so this proxy fits only dimensions backed by ADOMD.Net.
                return (Microsoft.AnalysisServices.AdomdClient.Dimension)this.ADOMDObject;
            }
        }
        #endregion Private Properties

        #region Internal Properties
        /// <summary>
        /// Returns collection of Attribute BIHierarchy objects
        /// </summary>
        internal override BIHierarchyCollection AttributeHierarchies
        {
            get
            {
                if (null == base.AttributeHierarchies)
                {
                    int iServerVersion = 8;
                    // Takes the text before the first dot of ServerVersion, e.g. "9.00.1399" gives
                    // 9. Int32.Parse throws FormatException if that text is not an integer, and
                    // the result stays in this local.
                    iServerVersion = Int32.Parse(this.ParentBICubeDefObject.BIConnectionObject.ServerVersion.Split('.')[0]);
                }

                return base.AttributeHierarchies;
            }
        }
        #endregion Internal Properties

        #region Constructor / Destructor
        internal AdomdClientV9DimensionProxy(BIDimension oBIDimension, object oADOMDDimension, BICubeDef oParentBICubeDef)
            : base(oBIDimension, oADOMDDimension, oParentBICubeDef)
        {
        }
        #endregion Constructor / Destructor

        #region Internal Methods
        internal override void PopulateADOMDProperties()
        {
            // The base fills its own state first, and the four fields below are then set from the
            // ADOMD.Net object.
            base.PopulateADOMDProperties();

            //Dimension dimension name
            this.Name = ADOMDClientDimension.Name;

            //Dimension caption
            this.Caption = ADOMDClientDimension.Caption;

            //Dimension description
            this.Description = ADOMDClientDimension.Description;

            //Dimension unique name
            this.UniqueName = ADOMDClientDimension.UniqueName;
        }
        #endregion Internal Methods
    }
}
