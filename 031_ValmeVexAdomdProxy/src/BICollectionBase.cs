namespace ValmeVex.AdomdProxy
{
    using System;
    using System.Collections;
    using System.Collections.Generic;
    using ValmeVex.Utility;

    /// <summary>
    /// Class BICollectionBase defines the behaviour 
    /// of a lazily loaded collection object that can be
    /// queried by index or key and enumerated.
    /// </summary>
    public class BICollectionBase<T> : IEnumerator, IEnumerable
    {
        #region Private_Members
        /// <summary>
        /// Count cache.
        /// </summary>
        private int _iCount;

        /// <summary>
        /// Enumerator position.
        /// </summary>
        private int _iPosition;

        /// <summary>
        /// All data loaded flag.
        /// </summary>
        private bool _bAllLoaded;

        /// <summary>
        /// Type for content of collection.
        /// </summary>
        private AdomdTypeEnum? _eAdomdType;

        /// <summary>
        /// Collection keyed by unique name.
        /// </summary>
        private Dictionary<string, T> _oKeyedCollection;

        /// <summary>
        /// Collection in load order.
        /// </summary>
        private List<T> _oIndexedCollection;
        #endregion Private_Members

        #region Protected_Properties
        /// <summary>
        /// Keeps track of enumerator position.
        /// </summary>
        protected int Position
        {
            get
            {
                return _iPosition;
            }
        }
        #endregion Protected_Properties

        #region Public_Properties
        /// <summary>
        /// Defines \ sets type of collection
        /// e.g. ADO MD or ADOMD.Net
        /// </summary>
        public AdomdTypeEnum AdomdType
        {
            get
            {
                // Throws InvalidOperationException if a subclass never set the type.
                return (AdomdTypeEnum)_eAdomdType;
            }

            protected set
            {
                _eAdomdType = value;
            }
        }

        /// <summary>
        /// Returns collection which can be queried by "key".
        /// </summary>
        protected Dictionary<string, T> KeyedCollection
        {
            get
            {
                return _oKeyedCollection;
            }
        }

        /// <summary>
        /// Returns collection which can be queried by "index"
        /// and can be enumerated.
        /// </summary>
        protected List<T> IndexedCollection
        {
            get
            {
                return _oIndexedCollection;
            }
        }

        /// <summary>
        /// Returns total number of items in collection
        /// </summary>
        public virtual int Count
        {
            get
            {
                //If it's all loaded it can be efficiently accessed from the indexed collection, else
                //use the efficient "count" path to find this out - it's up to the implementing class
                //to ensure this path is implemented in an efficient manner.
                if (this.AllDataLoaded)
                {
                    // A count of -1 means not yet known; once computed it is cached and never
                    // re-read.
                    if (-1 == _iCount)
                    {
                        this._iCount = this._oIndexedCollection.Count;
                    }
                }
                else
                {
                    if (-1 == _iCount)
                    {
                        // A count-only read may return -1 for providers that cannot count, and
                        // that result is then recomputed on every access.
                        this._iCount = this.ReadAllData(true);
                    }
                }

                return _iCount;
            }

            protected set
            {
                this._iCount = value;
            }
        }

        /// <summary>
        /// Returns if all data has been loaded from the ADO MD collection
        /// also sets if all data has been loaded from ADO MD collection.
        /// </summary>
        public bool AllDataLoaded
        {
            get
            {
                return this._bAllLoaded;
            }

            protected set
            {
                this._bAllLoaded = value;
            }
        }
        #endregion Public_Properties

        #region Constructor_and_Destructor
        /// <summary>
        /// Class constructor.
        /// </summary>
        public BICollectionBase()
        {
            // Position -1 means before the first item, as the IEnumerator contract requires.
            this._iPosition = -1;
            this._iCount = -1;
            this._bAllLoaded = false;
            this._oIndexedCollection = new List<T>();
            this._oKeyedCollection = new Dictionary<string, T>();
        }

        #endregion Constructor_and_Destructor

        #region Public_Abstract_Methods
        /// <summary>
        /// The collection is its own enumerator, so nested or concurrent enumerations share one
        /// position.
        /// </summary>
        public virtual IEnumerator GetEnumerator()
        {
            this._iPosition = -1;

            if (!_bAllLoaded)
            {
                // The first enumeration loads everything and caches the count.
                this._iCount = this.ReadAllData(false);
            }

            return this;
        }

        public virtual bool MoveNext()
        {
            this._iPosition++;
            if (this._iPosition >= this._oIndexedCollection.Count)
            {
                return false;
            }

            return true;
        }

        public virtual object Current
        {
            get
            {
                // Throws if called before MoveNext or after it returned false.
                return this._oIndexedCollection[this._iPosition];
            }
        }

        public virtual void Reset()
        {
            _iPosition = -1;
        }
        #endregion Public_Abstract_Methods

        #region Protected_Abstract_Methods

        /// <summary>
        /// Reads all data values from ADO MD.
        /// </summary>
        /// <param name="bCountOnly">
        /// Return just the number of items.
        /// </param>
        /// <returns>
        /// Returns count for those providers that support it.
        /// </returns>
        protected virtual int ReadAllData(bool bCountOnly)
        {
            if (!bCountOnly)
            {
                // A full load clears both collections and marks the data loaded before a subclass
                // fills them. Items added earlier by key lookup are discarded and then re-read.
                this.IndexedCollection.Clear();
                this.KeyedCollection.Clear();
                this._bAllLoaded = true;
            }

            return -1;
        }

        /// <summary>
        /// Adds item to collection.
        /// </summary>
        /// <param name="oItemObject">
        /// Object to add to collection.
        /// </param>
        /// <param name="strUniqueNameKey">
        /// Unique key to allow object to be
        /// queried from keyed collection.
        /// </param>
        protected void AddCollectionItem(string strUniqueNameKey, T oItemObject)
        {
            // Duplicate keys are ignored silently; the first item added with a given key wins in
            // both collections.
            if (!this._oKeyedCollection.ContainsKey(strUniqueNameKey))
            {
                this._oIndexedCollection.Add(oItemObject);
                this._oKeyedCollection.Add(strUniqueNameKey, oItemObject);
            }
        }
        #endregion Protected_Abstract_Methods
    }
}
