/*
 * Extends the select entry with advanced-search settings, all held on the wrapper interface
 * obtained by casting the base select entry. The public constructor fixes the search entity at
 * creation, which is why SearchEntity has only a getter. The internal constructor adopts an
 * existing wrapper entry and leaves its search entity as it was. Every other property reads and
 * writes the wrapper directly, so this class keeps no state of its own.
 */
using FensaTec.Data;
using FensaTec.Wrapper;
using Sage;

namespace FensaTec.Controls
{
    public class EntryAdvSearchSelect : EntrySelect
    {
        /// <summary>
        /// Result of an 'as' cast on iEntrySelect. It is null if the underlying entry is not an
        /// advanced search select, and every property then throws.
        /// </summary>
        protected ICrmEntryAdvSearchSelect iEntryAdvSearchSelect;

        public EntryAdvSearchSelect(string fieldName, string SearchEntity) : base(fieldName, EntryTypes.AdvSearchSelect)
        {
            iEntryAdvSearchSelect = iEntrySelect as ICrmEntryAdvSearchSelect;
            // The only place SearchEntity is written, since the property exposes no setter.
            iEntryAdvSearchSelect.SearchEntity = SearchEntity;
        }

        internal  EntryAdvSearchSelect(ICrmEntry entry) : base(entry)
        {
            iEntryAdvSearchSelect = iEntrySelect as ICrmEntryAdvSearchSelect;
        }

        public string Restrictor
        {
            set{ iEntryAdvSearchSelect.Restrictor = value; }
            get{ return iEntryAdvSearchSelect.Restrictor; }
        }

        public string SearchEntity
        {
            get{ return iEntryAdvSearchSelect.SearchEntity; }
        }

        public string TiedFields
        {
            set{ iEntryAdvSearchSelect.TiedFields = value; }
            get{ return iEntryAdvSearchSelect.TiedFields; }
        }

        public string SearchTable
        {
            set{ iEntryAdvSearchSelect.SearchTable = value; }
            get{ return iEntryAdvSearchSelect.SearchTable;}
        }

        public string ViewField
        {
            set{iEntryAdvSearchSelect.ViewField = value;}
            get{return iEntryAdvSearchSelect.ViewField;}
        }

        public string ssViewFields
        {
            set{ iEntryAdvSearchSelect.ssViewFields = value;}
            get{return iEntryAdvSearchSelect.ssViewFields;}
        }

        public string IdField
        {
            set{ iEntryAdvSearchSelect.IdField = value; }
            get{ return iEntryAdvSearchSelect.IdField; }
        }

        public bool SearchMultiple
        {
            set{ iEntryAdvSearchSelect.SearchMultiple = value; }
            get{ return iEntryAdvSearchSelect.SearchMultiple; }
        }

        public string SearchSql 
        {
            set{ iEntryAdvSearchSelect.SearchSQL = value; }
            get{ return iEntryAdvSearchSelect.SearchSQL; }
        }

        public bool DisableValueHyperlinking
        {
            set{ iEntryAdvSearchSelect.DisableValueHyperlinking = value; }
            get{ return iEntryAdvSearchSelect.DisableValueHyperlinking; }
        }
    }
}
