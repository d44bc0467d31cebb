/*
 * Hierarchy proxy for the ADOMD.NET client back end. The wrapped object is cast to an AdomdClient
 * Hierarchy, and its four names are copied into the base's strings when the proxy is populated.
 */
using System;
using Microsoft.AnalysisServices;

namespace ValmeVex.AdomdProxy
{
    internal class AdomdClientV9HierarchyProxy : ADOMDHierarchyBase
    {
        private Microsoft.AnalysisServices.AdomdClient.Hierarchy ADOMDClientHierarchy
        {
            get
            {
                return (Microsoft.AnalysisServices.AdomdClient.Hierarchy)ADOMDObject;
            }
        }

        /// <summary>
        /// Same lazy creation as ADOMDHierarchyProxy: built once on the first read with null as the
        /// first constructor argument, then reused.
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

        internal AdomdClientV9HierarchyProxy(BIHierarchy oBIHierarchy, Object oADOMDHierarchy, BIDimension oParentABIDimension)
            : base(oBIHierarchy, oADOMDHierarchy, oParentABIDimension)
        {
        }

        internal override void PopulateADOMDProperties()
        {
            base.PopulateADOMDProperties();
            // The values are copied as they are; unlike ADOMDHierarchyProxy, no DBNull mapping is
            // applied.
            Name = ADOMDClientHierarchy.Name;
            Description = ADOMDClientHierarchy.Description;
            UniqueName = ADOMDClientHierarchy.UniqueName;
            Caption = ADOMDClientHierarchy.Caption;
        }
    }//end of class
}//end of namespace

//end of file
