namespace ValmeVex.AdomdProxy
{
    /// <summary>
    /// Common parent of levels and positions, so a member can tell which kind produced it.
    /// </summary>
    public abstract class BIMemberParent : BIProxyManagerBase
    {
        #region internal types

        /// <summary>
        /// Drives the branches in member proxies that fill Type and ParentLevel.
        /// </summary>
        internal enum MemberParentTypeEnum
        {
            BILevel,
            BIPosition
        }
        #endregion

        #region internal properties

        internal abstract MemberParentTypeEnum MemberParentType
        {
            get;
        }

        #endregion
    }//end of class
}//end of namespace

//end of file
