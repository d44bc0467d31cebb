/*
 * Turns the edit data page into a page for inserting a new entity. Both constructors mark the page
 * as new and hide the delete button. Saving always inserts, then records the new Id in Keys and,
 * if workflow is on, saves the workflow for the new screen.
 */
using System.Web.UI;
using FensaTec.Data;
using FensaTec.Controls;
using FensaTec.UI;
using FensaTec.Utils;
using FensaTec.Errors;
using FensaTec.Wrapper;

namespace FensaTec.WebObject
{
    public class DataPageNew : DataPageEdit
    {
        public DataPageNew(string entityName, string idField) : this(entityName, idField, "")
        {
            _isNew = true;
        }

        public DataPageNew(string entityName, string idField, string screenName) : base(entityName, idField, screenName)
        {
            _isNew = true;
            DeleteButton = false;
            _dataPageType = "DataPageNew";
        }

        public string WorkflowName
	    {
		    set{ _workflowName = value;	}
		    get{ return _workflowName; }
	    }

	    public string WorkflowState
	    {
		    set{ _workflowState = value; }
		    get{ return _workflowState;}
	    }

        public override bool SaveChanges(bool isNew) 
        {
			if(base.SaveChanges(true))  //we call savechanges from base class with true, to insert
			{
                TableInfo ti = Metadata.GetTableInfo(EntityName);
				// Stores the new record's Id in Keys under the name of the table's key field.
				Keys[ti.Key] = Id;
				if(UseWorkflow)
					// IMPORTANT: here OK using EntityName, as this is for NEW
					SaveWorkflowNewScreen(EntityName);
				return true;
			}
			else
				return false;
        }
    }
}
