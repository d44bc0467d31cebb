using System;
using FensaTec.Wrapper;
using FensaTec.HTML;
using Sage;

namespace FensaTec.Controls
{
	/// <summary>
	/// Class used to represent a select entry.
	/// Use 1 Function to create:
	/// EntrySelect entry = new EntrySelect("NAMEFIELD");
	/// This will create a new select entry which is associated with the
	/// field, NAMEFIELD
	/// </summary>	
	public class EntrySelect : Entry
	{
        protected FensaTec.Wrapper.ICrmEntrySelect iEntrySelect = null;

        /// <summary>
        /// Perform the basic set up of the object for the field that we want to 
        /// control.
        /// </summary>
        /// <param name="fieldName">Name of the field that we want to control.</param>
        public EntrySelect(string fieldName)
            : base(fieldName, EntryTypes.Select)
        {
            // The "as" cast gives null when the underlying COM entry is not a select entry, and
            // then every property below throws a NullReferenceException.
            iEntrySelect = iBaseEntry as FensaTec.Wrapper.ICrmEntrySelect;
        }

        /// <summary>
        /// Perform the basic set up of the object for the field that we want to 
        /// control.
        /// </summary>
        /// <param name="fieldName">Name of the field that we want to control.</param>
        /// <param name="type">Type of entry control to create.</param>
        protected EntrySelect(string fieldName, EntryTypes type)
            : base(fieldName, type)
        {
            // Derived select types such as a table select pass their own entry type here, so they
            // share the same select interface.
            iEntrySelect = iBaseEntry as FensaTec.Wrapper.ICrmEntrySelect;
        }

        /// <summary>
        /// Constructor used by the wrapper code to create an Select Entry from 
        /// an existing COM Entry Object.
        /// </summary>
        /// <param name="entry">Exising COM Entry object to "mold" this object to be.</param>
        internal EntrySelect(ICrmEntry entry)
            : base(entry)
        {
            // Wraps an existing COM entry, so iEntrySelect is null unless that entry already
            // implements the select interface.
            iEntrySelect = iBaseEntry as FensaTec.Wrapper.ICrmEntrySelect;
        }

        /// <summary>
        /// Get or Set whether a blank value is allowed in this entry.
        /// </summary>
        public bool AllowBlank
        {
            get { return iEntrySelect.AllowBlank; }
            set { iEntrySelect.AllowBlank = value; }
        }


        /// <summary>
        /// Reads and writes the COM MultipleSelect flag, so the control can accept more than one
        /// value.
        /// </summary>
        public bool IsMultiple
        {
            get { return iEntrySelect.MultipleSelect; }
            set { iEntrySelect.MultipleSelect = value; }
        }

        /// <summary>
        /// Get or Set the family from which we will find the possible values 
        /// for this entry.
        /// </summary>
        public string LookupFamily
        {
            get { return iEntrySelect.LookupFamily; }
            set { iEntrySelect.LookupFamily = value; }
        }

        /// <summary>
        /// Remove the LookUp Item from the Entry.
        /// </summary>
        /// <param name="code">Code of the lookup that we want to remove.</param>
        public void RemoveLookup(string code)
        {
            // Forwards the code to the COM entry; the entry only hides this code from the list and
            // does not change the lookup family.
            iEntrySelect.RemoveLookUp(code);
        }			

    }
}
