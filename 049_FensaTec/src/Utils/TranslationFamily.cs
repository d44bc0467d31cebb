/*
 * Presents a CRM translation family as a string-to-string dictionary. The constructor fetches the
 * family through CRMWrapper and copies each code and its translation into a local Dictionary,
 * which then answers all reads, counts, lookups and enumeration. The indexer setter, Add, Remove
 * and Clear each call the family object and also update the local cache, so the two match only
 * while changes go through this instance. The finalizer releases the family if it is a COM object.
 */
using FensaTec.Wrapper;
using System.Collections.Generic;
using System.Runtime.InteropServices;

namespace FensaTec.Utils
{
    public class TranslationFamily : IDictionary<string, string>
    {
        #region private vars
        private ICrmTranslationFamily _translationFamily;
        private IDictionary<string, string> _items = new Dictionary<string, string>(8);
        #endregion

        #region constructors
        public TranslationFamily(string familyName)
        {
            _translationFamily = CRMWrapper.GetTranslationFamily(familyName);
            InitFamilyList();
        }

        /// <summary>
        /// Destructor
        /// </summary>
        ~TranslationFamily()
        {
            // Release failures are logged instead of thrown, since an exception escaping a
            // finalizer ends the process.
            try
            {
                // De-allocate the unmanaged
                if (_translationFamily != null)
                {
                    if (System.Runtime.InteropServices.Marshal.IsComObject(_translationFamily)) Marshal.ReleaseComObject(_translationFamily);
                }
            }
            catch (System.Exception ex)
            {
                CRMWrapper.LogDotNetErrorMessage("TranslationFamily", "Destructor", ex.Message);
            }
        }
        #endregion


        #region Properties

        public ICollection<string> Keys
        {
            get { return _items.Keys; }
        }

        public ICollection<string> Values
        {
            get { return _items.Values; }
        }

        public string this[string key]
        {
            //Normal read
            get { return _items[key]; }

            set
            {
                _items[key] = value;
                // Always passes true, even when the key is new, whereas Add passes false for a key
                // not yet cached.
                _translationFamily.AddTranslation(key, value, true);
            }
        }

        public int Count
        {
            get { return _items.Count; }
        }

        public bool IsReadOnly
        {
            get { return _items.IsReadOnly; }
        }

        #endregion

        private void InitFamilyList()
        {
            int customCount = _translationFamily.GetCount();
            string code;
            for (int i = 0; i < customCount; i++)
            {			
                code = _translationFamily.GetCodeByIndex(i);
                // Dictionary.Add throws ArgumentException if the family yields the same code
                // twice, which makes the constructor fail.
                _items.Add(code, _translationFamily.GetTranslation(code));
            }
        }
 

        #region IDictionary<string,string> implementation

        public void Add(string key, string value)
        {
            // New keys are sent with false and added to the cache; existing keys are sent with
            // true and their cached value is replaced.
            if (!ContainsKey(key))
            {
                _translationFamily.AddTranslation(key, value, false);
                _items.Add(key, value);
            }
            else
            {
                _translationFamily.AddTranslation(key, value, true);
                _items[key] = value;
            }
        }
        public bool ContainsKey(string key)
        {
            return _items.ContainsKey(key);
        }
        public bool Remove(string key)
        {
            // The family is asked to remove the key whether or not it is cached, so the returned
            // bool reflects only the local cache.
            _translationFamily.RemoveItem(key);
            return _items.Remove(key);
        }
        public bool TryGetValue(string key, out string value)
        {
            return _items.TryGetValue(key, out value);
        }

        #endregion


        #region ICollection<KeyValuePair<string,string>> implementation

        public void Add(KeyValuePair<string, string> item)
        {
            Add(item.Key, item.Value);
        }
        public void Clear()
        {
            // Walks the cache rather than the family, so only codes loaded or added through this
            // instance are removed; the cache is cleared after the loop because changing a
            // Dictionary while enumerating it throws.
            foreach (KeyValuePair<string, string> item in _items)
            {
                _translationFamily.RemoveItem(item.Key);
            }
            _items.Clear();
        }
        public bool Contains(KeyValuePair<string, string> item)
        {
            // A pair matches only when both its key and its value equal a cached entry.
            return _items.Contains(item);
        }
        public void CopyTo(KeyValuePair<string, string>[] array, int arrayIndex)
        {
            _items.CopyTo(array, arrayIndex);
        }
        public bool Remove(KeyValuePair<string, string> item)
        {
            // Removes by key alone, so a cached pair with the same key but a different value is
            // still removed.
            return Remove(item.Key);
        }

        #endregion

        #region IEnumerable<KeyValuePair<string,string>> implementation
        public IEnumerator<KeyValuePair<string, string>> GetEnumerator()
        {
            return _items.GetEnumerator();
        }
        #endregion

        #region IEnumerable Members
        System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator()
        {
            return _items.GetEnumerator();
        }
        #endregion
    }
}
