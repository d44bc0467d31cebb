using FensaTec.Data;
using FensaTec.Errors;
using FensaTec.UI;
using FensaTec.Wrapper;
using System.Collections.Generic;
using System.Runtime.InteropServices;
using Sage;

namespace FensaTec.Controls
{
    /// <summary>
    /// EntryGroup class - This class builds on SetEntryGroup by adding rows and columns to the output and providing access to the
    /// ICrmEntryGroup methods. Create it via a Factory method such as SetEntryGroup.Rows and SetEntryGroup.Columns
    /// <see cref="SetEntryGroup">SetEntryGroup for More Info</see>
    /// </summary>
    public class EntryGroup : ComplexBox, IList<Entry>
    {
        #region private vars
        /// <summary>
        /// Stored only; nothing in this class reads it when rendering.
        /// </summary>
        private bool _newLine = false;
        private bool _modeChanged = false;
        private int _rows = 1;
        private int _cols = 1;
        private int _mode = -1;
        private int _source = -1;
        /// <summary>
        /// Mirrors the COM entry group's entries in the same order; each change below must update
        /// both lists.
        /// </summary>
        private List<Entry> _entries = new List<Entry>(8);

        private Record _fillRecord;
        private Entity _fillEntity;

        ICrmEntryGroup _entryGroup = null;
        #endregion

        #region constructors
        public EntryGroup(string screenName)
        {
            _entryGroup = CRMWrapper.GetEntryGroup(screenName);
            // The wrapper signals an unknown screen with null, which is turned into an exception
            // here.
            if (_entryGroup == null)
                throw new FensaTecException("Screen not found: " + screenName);

            InitEntryList();
        }

        public EntryGroup(string screenName, string title) : this(screenName)
        {
            this.Title = title;
        }

        public EntryGroup(string screenName, string title, bool newLine) : this(screenName, title)
        {
            this.NewLine = newLine;
        }

        /// <summary>
        /// Used when the COM entry group already exists, so no screen lookup is made.
        /// </summary>
        internal EntryGroup(ICrmEntryGroup ASetEntryGroup)
        {
            _entryGroup = ASetEntryGroup;
            InitEntryList();
        }

        ~EntryGroup()
        {
            try
            {
                if (_entryGroup != null)
                    if (System.Runtime.InteropServices.Marshal.IsComObject(_entryGroup)) Marshal.ReleaseComObject(_entryGroup);
            }
            catch (System.Exception ex)
            {
                CRMWrapper.LogDotNetErrorMessage("EntryGroup", "Destructor", ex.Message);
            }
        }        
        #endregion

        #region properties

        public string EntityName
        {
            get { return _entryGroup.EntityName; }
        }

        public bool NewLine
        {
            get { return _newLine; }
            set { _newLine = value; }
        }

        public int Rows
        {
            get { return _rows; }
            // Values below 1, including zero and negatives, are clamped to 1.
            set { _rows = (value < 1 ? 1 : value); }
        }

        public int Cols
        {
            get { return _cols; }
            // Values below 1 are clamped to 1, as for Rows.
            set { _cols = (value < 1 ? 1 : value); }
        }

        public string CustomContent
        {
            get { return _entryGroup.CustomContent; }
            set { _entryGroup.CustomContent = value; }
        }

        public bool ModeUpdated
        {
            get { return _modeChanged; }
        }

        public Mode Mode
        {
            get
            {
                // -1 means the mode has not been read yet; it is then taken from the HiddenMode
                // field of the request and cached.
                if (_mode == -1)
                {
                    int mode;
                    if (int.TryParse(CRMWrapper._dispatch.EitherField("HiddenMode"), out mode))
                    {
                        _mode = mode;
                    }
                    else
                    {
                        // A missing or non-numeric HiddenMode falls back to 0.
                        _mode = 0;
                    }
                }
                return (Mode)_mode;
            }
            set
            {
                _mode = (int)value;
                // Marks the mode as set in code, so callers can tell it from a value read from the
                // request.
                _modeChanged = true;
            }
        }
        
        public bool hasRecord
        {
            get { return (getRecord == null ? false : true); }
        }

        public Record getRecord
        {
            get
            {
                if (_fillRecord != null)
                {
                    return _fillRecord;
                }
                else
                {
                    // Null when neither kind of fill has happened, which is what hasRecord tests.
                    return _fillEntity;
                }
            }
        }

        public bool IsReadOnly
        {
            get { return false; }
        }

        public Entry this[int index]
        {
            get { return _entries[index]; }
            set
            {
                _entries[index] = value;
                // Passes true to replace the entry at that position in the COM group.
                _entryGroup.AddEntry(value.getComObject(), index, true);
            }
        }

        public int Count
        {
            get { return _entries.Count; }
        }

        #endregion
                
        /// <summary>
        /// Swaps the COM object without reloading the entry list, so the cached entries may no
        /// longer match it.
        /// </summary>
        internal void SetEntryGroup(ICrmEntryGroup ASetEntryGroup)
        {
            _entryGroup = ASetEntryGroup;
        }

        private void InitEntryList()
        {
            int count = _entryGroup.GetEntryCount();
            for (int i = 0; i < count; i++)
            {
                ICrmEntry entry = _entryGroup.GetEntryByIndex(i);
                int entryType = entry.EntryType;
                // Picks the wrapper class from the COM entry type code; any code not listed
                // becomes a plain Entry.
                switch (entryType)
                {
                    case 21:
                        {
                            _entries.Add(new EntrySelect(entry));
                            break;
                        }
                    case 27:
                        {
                            _entries.Add(new EntrySelectTable(entry));
                            break;
                        }
                    case 56:
                        {
                            _entries.Add(new EntryAdvSearchSelect(entry));
                            break;
                        }
                    default:
                        {
                            _entries.Add(new Entry(entry));
                            break;
                        }
                }
            }
        }


        private void prepareCustomEntries(Record recordObject)
        {
            foreach (Entry entry in _entries)
            {
                // Exact type check, so classes derived from EntryCustom are skipped.
                if (entry.GetType() == typeof(EntryCustom))
                {
                    ((EntryCustom)entry).Body.Mode = this.Mode;
                    // With no record, the value is taken from the request field of the same name.
                    if (recordObject != null)
                    {
                        ((EntryCustom)entry).Body.Value = recordObject.GetFieldAsString(((EntryCustom)entry).Name);
                    }
                    else
                    {
                        ((EntryCustom)entry).Body.Value = CRMWrapper._dispatch.EitherField(((EntryCustom)entry).Name);
                    }
                    ((EntryCustom)entry).Prepare();
                }
            }
        }

        /// <summary>
        /// This procedure loads all the fields listed in the entrygroup from a given source, which can be the window, the cookie, default values, etc.
        /// It is not the same as a recordset because this class does not control the database, but provides a special condition.
        /// In fact, you can also fill an entity, through its FillEntity method.
        /// NOTE: An id is NOT set by this method since there is no Record.
        /// </summary>
        /// <param name="source">Source where the record will attempt to load its fields</param>
        public void Fill(DataSource source)
        {
            // Only records which source to render from; the fill itself happens when the HTML is
            // built.
            _source = (int)source;
            _fillRecord = null;
            _fillEntity = null;
            //Nothing to Fill from...
        }

        /// <summary>
        /// This procedure loads all the fields listed in the entrygroup with values taken from an entity object.
        /// Any changes made to this entrygroup object do not result in updates to the database record unless you call entity.Save() afterwards.
        /// However, if you provide an ID for that Record, you may use Record.Update to do a massive save
        /// </summary>
        /// <param name="entityObject">An entity, whose internal ICrmEntity object is used as a byval parameter</param>
        public void Fill(Record recordObject)
        {
            // The COM group is given the record's internal entity first; the record is then kept
            // so HtmlBody can render from it.
            _entryGroup.FillEntityFromContent(recordObject.GetInternalEntity());
            
            _fillRecord = recordObject;
            _fillEntity = null;
            // Resetting the source to -1 gives the record priority; each Fill clears the other two
            // fill paths.
            _source = -1;
        }
        /// <summary>
        /// This procedure loads all the fields listed in the entrygroup with values taken from an entity object.
        /// Any changes made to this entrygroup object do not result in updates to the database record unless you call entity.Save() afterwards.
        /// Note that when read fields are filled, it pulls the record into memory since the read fields are actually customized crm calculated fields that cannot be chosen by the entitylist mechanism
        /// </summary>
        /// <param name="entityObject">An entity, whose internal ICrmEntity object is used as a byval parameter</param>
        public void Fill(Entity entityObject)
        {
            // An Entity is handled through its Record base to reach the internal entity.
            _entryGroup.FillEntityFromContent(((Record)entityObject).GetInternalEntity());

            _fillEntity = entityObject;
            _fillRecord = null;
            _source = -1;
        }

        /// <summary>
        /// This procedure looks for an Entry that has been previously created
        /// </summary>
        /// <param name="fieldName">Name of the field that will be searched inside the Entries collection</param>
        /// <returns>An entry if one is found, null if it doesnt</returns>
        public Entry GetEntry(string fieldName)
        {
            foreach (Entry entry in _entries)
                if (entry.Name == fieldName)
                    return entry;

            return null;
        }

        /// <summary>
        /// This method returns the edit HTML for the fields contained in this entrygroup.
        /// The Html returned will be the same as that of an ASP class containing the same fields in edit mode.  It includes labels and the type of control required per field.
        /// Before you call this procedure, remember to call the Fill method.
        /// </summary>        
        /// <returns>The Html of the fields in the entrygroup</returns>
        public string GetHtmlInEditMode()
        {
            // Source 0 is passed; the built HTML is stored in _inner so ToHtml wraps it in the box
            // instead of building it again.
            _inner = new HTMLString(_entryGroup.GetEditHtml(0));
            return ToHtml();
        }

        /// <summary>
        /// This method returns the edit HTML for the fields contained in this entrygroup.
        /// The Html returned will be the same as that of an ASP class containing the same fields in edit mode.  It includes labels and the type of control required per field.
        /// Before you call this procedure, remember to call the Fill method.
        /// </summary>
        /// <param name="source">The source from which to fill the entrygroup with the file's values from rather than the entitygroup object from which this procedure was called.</param>
        /// <returns>The Html of the fields in the entrygroup from a source different from the EntryGroup's last fill value</returns>
        public string GetHtmlInEditMode(DataSource source)
        {
            _inner = new HTMLString(_entryGroup.GetEditHtml((int)source));
            return ToHtml();
        }

        /// <summary>
        /// This method returns the edit HTML for the fields contained in this entrygroup.
        /// The Html returned will be the same as that of an ASP class containing the same fields in edit mode.  It includes labels and the type of control required per field.
        /// Before you call this procedure, remember to call the Fill method.
        /// </summary>
        /// <param name="entityObject">An entity, whose entrgroup values will replace the file's values from rather than the entitygroup object from which this procedure was called.</param>
        /// <returns>The Html of the fields in the entrygroup from an entity's actual values</returns>
        public string GetHtmlInEditMode(Entity entityObject)
        {
            _inner = new HTMLString(_entryGroup.GetEditHtmlFromEntity(((Record)entityObject).GetInternalEntity()));
            return ToHtml();
        }

        /// <summary>
        /// This method returns the edit HTML for the fields contained in this entrygroup.
        /// The Html returned will be the same as that of an ASP class containing the same fields in edit mode.  It includes labels and the type of control required per field.
        /// Before you call this procedure, remember to call the Fill method.
        /// </summary>
        /// <param name="entity">An entity, whose entrgroup values will replace the file's values from rather than the entitygroup object from which this procedure was called.</param>
        /// <returns>The Html of the fields in the entrygroup from an entity's actual values</returns>
        public string GetHtmlInEditMode(Record recordObject)
        {
            _inner = new HTMLString(_entryGroup.GetEditHtmlFromEntity(recordObject.GetInternalEntity()));
            return ToHtml();
        }

        /// <summary>
        /// This method returns the view HTML for the fields contained in this entrygroup.
        /// The Html returned will be the same as that of an ASP class containing the same fields in view mode.  It includes labels and the type of control required per field.
        /// Before you call this procedure, remember to call the Fill method.
        /// </summary>
        /// <param name="source">The source from which to fill the entrygroup with the file's values from rather than the entitygroup object from which this procedure was called.</param>
        /// <returns>The Html of the fields in the entrygroup from a source different from the EntryGroup's last fill value</returns>
        public string GetHtmlInViewMode(DataSource source)
        {
            _inner = new HTMLString(_entryGroup.GetViewHtml((int)source));
            return ToHtml();
        }

        /// <summary>
        /// This method returns the view HTML for the fields contained in this entrygroup.
        /// The Html returned will be the same as that of an ASP class containing the same fields in view mode.  It includes labels and the type of control required per field.
        /// Before you call this procedure, remember to call the Fill method.
        /// </summary>
        /// <param name="entityObject">An entity, whose entrgroup values will replace the file's values from rather than the entitygroup object from which this procedure was called.</param>
        /// <returns>The Html of the fields in the entrygroup from an entity's actual values</returns>
        public string GetHtmlInViewMode(Entity entityObject)
        {
            _inner = new HTMLString(_entryGroup.GetViewHtmlFromEntity(((Record)entityObject).GetInternalEntity()));
            return ToHtml();
        }

        /// <summary>
        /// This method returns the view HTML for the fields contained in this entrygroup.
        /// The Html returned will be the same as that of an ASP class containing the same fields in view mode.  It includes labels and the type of control required per field.
        /// Before you call this procedure, remember to call the Fill method.
        /// </summary>
        /// <param name="entity">An entity, whose entrgroup values will replace the file's values from rather than the entitygroup object from which this procedure was called.</param>
        /// <returns>The Html of the fields in the entrygroup from an entity's actual values</returns>
        public string GetHtmlInViewMode(Record recordObject)
        {
            _inner = new HTMLString(_entryGroup.GetViewHtmlFromEntity(recordObject.GetInternalEntity()));
            return ToHtml();
        }

        public string GetSqlForSearch()
        {
            return CRMWrapper.GetValidString(_entryGroup.GetSqlForSearch());         
        }

        /// <summary>
        /// This method validates the fields (and at the same time the entrygroup object if and only if it has been filled with an entity or record)
        /// </summary>
        /// <returns>True if the validation was true as per standard CRM validations, of fields and conditionally upon the entitygroup fill method used</returns>
        public bool Validate()
        {
            return _entryGroup.Validate();
        }

        protected override string HtmlBody()
        {
            string buffCaption = "";
            string buffBody = "";

            // First check caption and pre-build the html if necessary
            if (_caption != null && _caption.Text.Length > 0)
                buffCaption = "<tr><td colspan=" + COL_SPAN + ">" + _caption.ToHtml() + "</td></tr>";

            // Now create the body (if it exists yet, because it may not have been built)
            if (_inner == null)
            {
                if (_fillRecord != null)
                {                    
                    prepareCustomEntries(_fillRecord);
                    // Any mode other than Edit renders as view.
                    if (this.Mode == Mode.Edit)
                        GetHtmlInEditMode(_fillRecord);
                    else
                        GetHtmlInViewMode(_fillRecord);
                }
                else if (_fillEntity != null)
                {
                    prepareCustomEntries(_fillEntity);
                    if (this.Mode == Mode.Edit)
                        GetHtmlInEditMode(_fillEntity);
                    else
                        GetHtmlInViewMode(_fillEntity);
                }
                else if (_source != -1)
                {
                    prepareCustomEntries(null);
                    if (this.Mode == Mode.Edit)
                        GetHtmlInEditMode((DataSource)_source);
                    else
                        GetHtmlInViewMode((DataSource)_source);
                }
                else
                {
                    // A placeholder is shown when nothing has been filled; _inner stays null, so
                    // this text is drawn again on each render.
                    buffBody += new HTMLString("No Record");
                }
            }
            // Set by the GetHtml call above, which itself calls ToHtml; that nested render happens
            // only because _inner is null on entry.
            if (_inner != null)
                buffBody += _inner.ToHtml();

            // The caption row and the body share COL_SPAN (3) columns.
            return buffCaption + CRMWrapper._HTMLBuilder.BoxContent(buffBody, COL_SPAN, "CONTENT", this.BottomBorder, this.TopBorder, "");
        }


        #region IList<Entry> implementation
        public int IndexOf(Entry item)
        {
            return _entries.IndexOf(item);
        }
        public void Add(Entry item)
        {
            // The COM position passed is Count, the zero-based end, as Insert passes the zero-based index.
            _entryGroup.AddEntry(item.getComObject(), _entries.Count, false);
            _entries.Add(item);
        }
        public void Insert(int index, Entry item)
        {
            // The local list changes before the COM call; if that call throws, the two lists
            // differ.
            _entries.Insert(index, item);
            _entryGroup.AddEntry(item.getComObject(), index, false);
        }
        public void RemoveAt(int index)
        {
            // The COM group removes by field name, so entries sharing a name can remove the wrong
            // COM entry.
            _entryGroup.RemoveEntry(_entries[index].Name);
            _entries.RemoveAt(index);
        }
        public void Clear()
        {
            int size = _entries.Count;
            // Walks backwards so each removal does not shift the entries still to be removed.
            for (int i = size; i > 0; i--)
            {
                Remove(_entries[i - 1]);
            }
            _entries.Clear();
        }
        public bool Contains(Entry item)
        {
            return _entries.Contains(item);
        }
        public void CopyTo(Entry[] array, int arrayIndex)
        {
            _entries.CopyTo(array, arrayIndex);
        }
        public bool Remove(Entry item)
        {
            // Uses the list's equality, so only the first matching entry is removed.
            if (_entries.IndexOf(item) >= 0)
            {
                RemoveAt(_entries.IndexOf(item));
                return true;
            }
            return false;
        }
        #endregion

        #region IEnumerable<Entry> and IEnumerable Members
        public IEnumerator<Entry> GetEnumerator()
        {
            return _entries.GetEnumerator();
        }
        System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator()
        {
            return _entries.GetEnumerator();
        }
        #endregion
        
        /// <summary>
        /// Overloaded method. Use: Entry entry = new Entry(fieldName); entryGroup.Add(entry);
        /// </summary>
        /// <param name="fieldName"></param>
        /// <returns></returns>
        [System.Obsolete("Use: New Entry(fieldName); EntryGroup.Add(Entry);")]
        public Entry CreateEntry(string fieldName)
        {
            Entry entry = new Entry(fieldName);
            Add(entry);
            
            return entry;
        }

        [System.Obsolete("Use: New EntrySelect(fieldName); EntryGroup.Add(EntrySelect);")]
        public EntrySelect CreateEntrySelect(string fieldName)
        {
            EntrySelect entry = new EntrySelect(fieldName);
            Add(entry);
            
            return entry;
        }

        [System.Obsolete("Use: New EntrySelectTable(fieldName); EntryGroup.Add(EntrySelectTable);")]
        public EntrySelectTable CreateEntrySelectTable(string fieldName)
        {
            EntrySelectTable entry = new EntrySelectTable(fieldName);
            Add(entry);

            return entry;
        }

        [System.Obsolete("Use the method FILL")]
        public void FillEntityFromContent(Record recordObject)
        {
            Fill(recordObject);
        }

        [System.Obsolete("Use the method Remove or RemoveAt")]
        public bool RemoveEntry(string fieldName)
        {
            foreach (Entry entry in _entries)
            {
                if (entry.Name == fieldName)
                {
                    return Remove(entry);
                }
            }
            return false;
        }
    }
}
