namespace ValmeVex.AdomdProxy
{
    /// <summary>
    /// Implements the BIPropertyCollection class.
    /// </summary>
    public class BIPropertyCollection : BICollectionBase<BIProperty>
    {
        #region PROPERTIES

        /// <summary>
        /// Gets a row by position in the collection.
        /// </summary>
        /// <param name="index">Specifies the position in the collection for the BIProperty to be retrieved</param>
        /// <returns>
        /// The requested BIProperty from the collection.
        /// </returns>
        public BIProperty this[int index]
        {
            get { return IndexedCollection[index]; }

        }

        /// <summary>
        /// Gets a row by name in the collection.
        /// </summary>
        /// <param name="index">
        /// Specifies the name in the collection for the BIProperty to be retrieved.
        /// </param>
        /// <returns>
        /// The requested BIProperty from the collection.
        /// </returns>
        public BIProperty this[string index]
        {
            // Returns null for an unknown name instead of throwing.
            get
            {
                BIProperty oBIProperty = null;
                if (KeyedCollection.ContainsKey(index))
                {
                    oBIProperty = KeyedCollection[index];
                }
                return oBIProperty;
            }
        }
        #endregion

        #region CONSTRUCTOR
        internal BIPropertyCollection(AdomdTypeEnum eAdomdType)
        {
            AdomdType = eAdomdType;
        }

        #endregion

        #region INTERNAL METHODS
        /// <summary>
        /// Properties are keyed by name; how a duplicate name is handled depends on
        /// AddCollectionItem in the base.
        /// </summary>
        internal void AddProperty(BIProperty oBIProperty)
        {
            AddCollectionItem(oBIProperty.Name, oBIProperty);
        }
        #endregion

        protected override int ReadAllData(bool bCountOnly)
        {
            if (AllDataLoaded)
                return Count;

            int iRows = base.ReadAllData(bCountOnly);

            // The base result is discarded; the count is taken from the keyed collection, so it
            // reflects only named entries.
            iRows = KeyedCollection.Count;

            return iRows;

        }
    }
}
