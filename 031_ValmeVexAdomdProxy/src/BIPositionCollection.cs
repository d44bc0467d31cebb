/*
 * Holds the positions of one axis as BIPosition wrappers. They are copied eagerly at construction
 * from either an ADOMD COM Positions collection or an AdomdClient PositionCollection, depending on
 * the parent axis's AdomdType. Because the positions are copied up front and AllDataLoaded is set,
 * later count requests are answered from the copied list without going back to the provider.
 */
using System;
using ADODB;
using ADOMD;
using ValmeVex.Utility;
using Microsoft.AnalysisServices.AdomdClient;
namespace ValmeVex.AdomdProxy
{
    /// <summary>
    /// Implements the BIPositionCollection class.
    /// </summary>
    public class BIPositionCollection : BICollectionBase<BIPosition>
    {
        #region Fields
        /// <summary>
        /// parent BIAxis
        /// </summary>
        private BIAxis _oParentBIAxis;
        #endregion
        

        private static bool TEST = false;

        private void Test(ADOMD.Positions oADOMDPositionCollection)
        {
            ADOMD.Members oMembers;
            ADOMD.Position oPosition;
            ADOMD.Member oMember;

            int j;
            int k;

            foreach (ADOMD.Position oPosition1 in oADOMDPositionCollection)
            {
                oMembers = oPosition1.Members;

                Int32 iOrdinal = oPosition1.Ordinal;

                foreach (ADOMD.Member oMember1 in oMembers)
                {
                    System.String strCaption = oMember1.Caption;
                    System.String strDescription = oMember1.Description;
                    Int32 iChildCount = oMember1.ChildCount;


                    Boolean bDrilledDown = oMember1.DrilledDown;

                    InteropServicesHelper.ReleaseComObject(oMember1);
                }
                InteropServicesHelper.ReleaseComObject(oMembers);

            InteropServicesHelper.ReleaseComObject(oPosition1);
            }

            for (j = 0; j < oADOMDPositionCollection.Count; j++)
            {
                oPosition = oADOMDPositionCollection[j];
                oMembers = oPosition.Members;

                Int32 iOrdinal = oPosition.Ordinal;

                for (k = 0; k < oMembers.Count; k++)
                {
                    oMember = oMembers[k];
                    System.String strCaption = oMember.Caption;
                    System.String strDescription = oMember.Description;
                    Int32 iChildCount = oMember.ChildCount;

                    Boolean bDrilledDown = oMember.DrilledDown;
                    InteropServicesHelper.ReleaseComObject(oMember);
                }
                InteropServicesHelper.ReleaseComObject(oMembers);

                InteropServicesHelper.ReleaseComObject(oPosition);
            }

            InteropServicesHelper.ReleaseComObject(oADOMDPositionCollection);
        }


        internal BIPositionCollection(object oADOMDPositionCollection, BIAxis oParentBIAxis)
        {

            if (TEST)
                Test((ADOMD.Positions)oADOMDPositionCollection);


            _oParentBIAxis = oParentBIAxis;

            // The provider type comes from the parent axis and decides how the raw collection is
            // cast. An AdomdType that matches neither branch leaves the collection empty.
            AdomdType = oParentBIAxis.AdomdType;

            if (AdomdTypeEnum.ADOMDDBV8 == AdomdType)
            {

                ADOMD.Position tmpPos;

                // Each COM position is fetched by index, wrapped, and its reference released
                // before the next one is fetched.
                for (int i = 0; i < ((ADOMD.Positions)oADOMDPositionCollection).Count; ++i)
                {
                    tmpPos = (ADOMD.Position)((ADOMD.Positions)oADOMDPositionCollection)[i];
                    IndexedCollection.Add(new BIPosition((ADOMD.Position)tmpPos, oParentBIAxis));
                    InteropServicesHelper.ReleaseComObject(tmpPos);
                }

                // The COM Positions object passed in is released here as well, so the caller must
                // not use it after this constructor returns.
                InteropServicesHelper.ReleaseComObject(oADOMDPositionCollection);
            }
            else if (AdomdTypeEnum.AdomdClientV9 == AdomdType || AdomdTypeEnum.Mondrian == AdomdType)
            {
                // AdomdClient positions are managed objects, so they are wrapped without any
                // explicit release.
                foreach (Microsoft.AnalysisServices.AdomdClient.Position oPosition in (Microsoft.AnalysisServices.AdomdClient.PositionCollection)oADOMDPositionCollection)
                {
                    IndexedCollection.Add(new BIPosition(oPosition, oParentBIAxis));
                }
            }
            // Marks the data as complete so ReadAllData returns Count at once instead of reading
            // again.
            AllDataLoaded = true;
        }

        #region PROPERTIES
        /// <summary>
        /// Gets a BIPosition given its index.
        /// </summary>
        /// <param name="index">Specifies the index of the BIPosition.</param>
        /// <returns>The requested BIPosition position.</returns>
        public BIPosition this[int index]
        {
            // Reads the copied list, so no provider call happens here.
            get { return IndexedCollection[index]; }
        }
        #endregion


        #region OVERRIDES

        protected override int ReadAllData(bool bCountOnly)
        {

            if (AllDataLoaded)
                return Count;

            int iRows;
             // The base result is replaced by the number of items in the copied list.
             iRows = base.ReadAllData(bCountOnly);

            iRows = IndexedCollection.Count;

            return iRows;

        }

        #endregion
    }
}
