using System;
using FensaTec.UI;
using FensaTec.WebObject;
using FensaTec.Utils;
using FensaTec.Wrapper;
using FensaTec.Controls;
using FensaTec.Data;
using FensaTec.Errors;
using FensaTec.HTML;
using Sage;


namespace FensaTec.WebObject
{
    public class DataPageEdit : DataPageBase
    {
        private ContentBox _workflowScreen = null;
        protected bool _saveSuccessful = false;
        protected bool _isNew = false;
        private string _urlAfterSave = "";
        private bool _saveButton = true;
        private bool _cancelButton = true;
        private bool _deleteButton = true;
        private bool _showValidationError = true;
        protected string _workflowName = "";
        protected string _workflowState = "";
        public string SaveMethod = "RunDataPage";
        public string CancelMethod = "RunSearchPage";
        public string DeleteMethod = "RunDataPageDelete";

        public DataPageEdit(string entityName, string idField)
            : this(entityName, idField, "")
        {
        }

        public DataPageEdit(string entityName, string idField, string screenName) : base(entityName, idField, screenName)
        {
            _modeDefault = Mode.Edit;
            _dataPageType = "DataPageEdit";
        }

        #region Properties

        public bool SaveButton
        {
            get { return _saveButton; }
            set { _saveButton = value; }
        }

        public bool ShowValidationError
        {
            get { return _showValidationError; }
            set { _showValidationError = value; }
        }

        public bool CancelButton
        {
            get { return _cancelButton; }
            set { _cancelButton = value; }
        }

        public bool DeleteButton
        {
            get { return _deleteButton; }
            set { _deleteButton = value; }
        }

        public string UrlAfterSave
        {
            get 
            { 
                // The default is computed lazily on first read and then cached, so SaveMethod must
                // be changed before this is first read or the change is ignored.
                if (_urlAfterSave == "") _urlAfterSave = UrlDotNet(ThisDotNetDll,SaveMethod);
                return _urlAfterSave;
            }
            set { _urlAfterSave = value; }
        }

        public bool SaveSuccessful
        {
            get { return _saveSuccessful; }
        }
        #endregion

        #region Work Flow
        /// <summary>
        /// Fills the Workflow screen. If a vlaid null param is provided, then empty entries will be shown. If the record
        /// exists, a certain workflow on the record will be shown.
        /// </summary>
        public void FillWorkflowScreen(Record record)
        {
            // A null record asks for the screen used for a new workflow; otherwise the workflow
            // already on the record is shown. WorkflowScreen must be read first, or
            // _workflowScreen is still null here.
            if (record == null)
                _workflowScreen.Inner = new HTMLString(this.GetWorkflowNewScreen(this.EntityName));
            else
                _workflowScreen.Inner = new HTMLString(this.GetWorkflowEditScreen(this.EntityName, record));
        }

        public ContentBox WorkflowScreen
        {
            get
            {
                // Without workflow the getter returns null and never creates the box, so callers
                // must check UseWorkflow.
                if (!this.UseWorkflow)
                {
                    return null;
                }
                if (_workflowScreen == null)
                    _workflowScreen = new ContentBox();
                return _workflowScreen;
            }
        }

        #endregion

				
        public virtual void AddCancelButton()
        {
            if (CancelButton)
            {
                string url = UrlDotNet(ThisDotNetDll, CancelMethod);
                AddUrlButton("Cancel", "Cancel.gif", url);
            }
        }

        public virtual void AddDeleteButton()
        {
            // The delete button is shown only when the flag is set and the current user has delete
            // rights over this record's territory, assignee, team and creator.
            if (DeleteButton && (CurrentUser.IsInRange(Sage.PermissionType.Delete, EntityName, TerritoryId, AssignedToUserId, AssignedToTeamId, CreatedByUserId)))
            {
                string url = UrlDotNet(ThisDotNetDll, DeleteMethod);
                AddUrlButton("Delete", "Delete.gif", url);
            }
        }


        public override void PreBuildContents()
        {
            base.PreBuildContents();
            //Any Pre build functionality.
        }

        public virtual void EntryGroups_FillRecordFromContent(FensaTec.Data.Record info)
        {
            //From this entryGroup list.
            //The Validate will iterate through ALL of the Entry Group values in the screen
            //asking each one to attach to an entity and start loading values from the Content Screen. (Which in turn
            //iterates through all Entries on the Entry Group and loads each Entry.
            //which returns True if ALL Entry Groups Validate.
            //NOTE: this Validate method validates EVERY Entry Group object in List.
            //this should be overridden for each Type of Datapage Interface
            foreach (EntryGroup screen in EntryGroups)
            {
                //Only Processing those that have a valid Record Mode.
                if (screen != null)
                    screen.Fill(info);
            }
        }

        /// <summary>
        /// Runs the whole save inside one transaction: it commits only when every step succeeded,
        /// rolls back otherwise, and always frees locks.
        /// </summary>
        public virtual bool SaveChanges(bool isNew)
        {
            bool wasSucessful = false;
            //start auto commit mode
            this.Dispatch.StartTransaction();
            CRMWrapper.LogDotNetMessage("DataPageEdit - SaveChanges - Saving new Record for :" + EntityName);

            try
            {
                // Code included to support workflow
                // The workflow Name and State are used as the default Name & State for a new workflow. These are only
                // used for the first entry of this screen's entrygroups when the screen is a new one. If the screen 
                // already exists, this name will be ignored.
                // E.g user hits add new person screen. As a part of this screen he adds a workflow. If he selects this workflow
                // or his is selected by default, we want to add a new person record, and then add a specific record to the workflow
                // in question as an Entity code 11. 
                bool firstEntryGroup = true;

                // Recorded so ToUIObject later knows to show the screen for a new workflow.
                _isNew = isNew;
                //branch to add or edit for number of records in record info.
                if (isNew)
                {
                    wasSucessful = true;
                    foreach (EntryGroup screen in EntryGroups)
                    {
                        //Build The Primary Record for a insert. This must be the First Entry.
                        //Remaining entries (children attatched in BeforeSave()).
                        if (!screen.hasRecord)
                        {
                            // Each group that has no record gets a fresh entity of its own type to
                            // be inserted.
                            Record info = new Entity(screen.EntityName);
                            screen.Fill(info);
                        }

                        //Call the BeforeSave function to allow for Any changes or work before
                        //saving to DB, This will insert related Child Records & Entries or 
                        //Change Entities. 
                        BeforeSave(screen);

                        // The default workflow name and state are attached only to the first
                        // group's record, and only when both are set.
                        if (this.UseWorkflow && _workflowName != "" && _workflowState != "")
                        {
                            // this code will insert the workflow manually we have a new person or item.
                            if (firstEntryGroup)
                            {
                                firstEntryGroup = false;
                                screen.getRecord.SetWorkflowInfo(_workflowName, _workflowState);
                            }
                        }
                        //Save the Entity so you have a valid ID for all entrygroups
                        screen.getRecord.SaveChanges();
                        // A negative id means the insert failed; the loop stops, and the finally
                        // block rolls back any groups already saved.
                        if (screen.getRecord.RecordId < 0)
                        {
                            //don't bother to see if there are transactions failed or not since this is the first one and has no linking to do.
                            wasSucessful = false;
                            break;
                        }

                        // The first entry group should have an Id we require this 
                        //for the rest of the transation the AfterSave function
                        if (this.Id == -1)
                        { Id = screen.getRecord.RecordId; }

                        AfterSave(screen);
                    }
                }
                else
                {
                    foreach (EntryGroup list in EntryGroups)
                    {
                        //only editing those entity groups with the EDIT mode.
                        //The Screen that was built as a NEW SCREEN, will be totaly overwritten.
                        //The entities members of an EDIT Screen can be changed however
                        //the Entity will Remain the ensame
                        if (list.Mode != Mode.New)
                        {
                            //Create the basic Entity based on a find.
                            //NOTE: for Complex Transactions you cant use this method of finding.. however ALL entry screens
                            //fall under the DataPage Edit Screens and other associated classes are really used to facilitate this.
                            //versus making new entry interfaces.
                            if (!list.hasRecord)
                            {
                                // Existing records are found by IdField = Id. This builds a SQL
                                // text condition from the integer Id.
                                Record ri = FindRecord(EntityName, IdField + " = " + Convert.ToString(Id));
                                list.Fill(ri);
                            }
                            //Call the BeforeSave function to allow for Any changes or work before
                            //saving to DB, This will allow child Entries to be processed &
                            //Change Entities.
                            BeforeSave(list);
                            //Save the Entity
                            list.getRecord.SaveChanges();
                            AfterSave(list);
                        }
                    }
                    // The workflow screen is saved after every group, inside the same transaction.
                    if (this.UseWorkflow)
                        this.SaveWorkflowNewScreen(EntityName);

                    wasSucessful = true;
                 
                }
            }
            catch (System.Exception ex)
            {
                CRMWrapper.LogDotNetErrorMessage("DataPageEdit", "SaveChanges", ex.Message);
                wasSucessful = false;
                // Rethrowing after setting the flag means the finally block still rolls back and
                // frees locks before the exception leaves.
                throw ex;
            }
            finally
            {
                if (wasSucessful)
                    Dispatch.Commit();
                else
                    Dispatch.Rollback();
                // Free all related supporting Record objects
                Dispatch.FreeLocks();

            }
            return wasSucessful;
        }

        /// <summary>
        /// This builds what ever is need to filled in the Form object. 
        /// This is a crucial interface between DataPage and LIST PAGES.
        /// </summary>
        public override void BuildContents()
        {
            try
            {
                bool saveWorked = true;
                // Only the Save mode posted by the Save button triggers validation and saving;
                // every other mode just builds the screen.
                if (Mode == Mode.Save)
                { 
                    //Validate.
                    if (Validate())
                    {
                        //Save
                        if (SaveChanges(false))
                        {
                            // On success the page redirects in the browser, and the flag below
                            // stops the screen being built under that script.
                            AddContent("<script>window.location = '" + UrlAfterSave + "';</script>");
                            saveWorked = false;
                        }
                    }
                    else
                    {
                        if (ShowValidationError)
                        {
                            //throw exception
                            AddError(Captions.sCap_ErrorValidation);
                        }
                        // After a failed validation the page falls back to Edit, so the form is
                        // shown again with the error.
                        Mode = Mode.Edit;
                    }
                }

                if (saveWorked)
                {
                    BuildScreen();
                }

            }
            catch (FensaTecException sex)
            {
                CRMWrapper.LogDotNetErrorMessage("DataPageEdit", "BuildContents", sex.Message);
                throw sex;
            }
            catch (System.Exception ex)
            {
                CRMWrapper.LogDotNetErrorMessage("DataPageEdit", "BuildContents", ex.Message);
                // Exceptions that are not already FensaTecException are wrapped in a translated
                // build error; the original stays as the inner exception.
                throw new FensaTecException(Captions.sCap_DotNetBuildError, ex);
            }
        }

        public override bool Validate()
        {
            // Stops at the first group that fails, so later groups are not validated and no
            // further errors are produced.
            foreach (EntryGroup screen in EntryGroups)
            {
                if (!screen.Validate())
                {
                    return false;
                }
            }

            if (this.UseWorkflow)
                return this.ValidateWorkflowNewScreen();

            return true;
        }
        
        public override VerticalPanel ToUIObject()
        {
            VerticalPanel v = base.ToUIObject();

            if (Mode == Mode.Edit && UseWorkflow)
            {
                // If this screen does not contains any data, then we are probably creating a new 'Item'. As a result
                // probably, the record does not exist. We pull up the default workflow screen in this case. If there is 
                // no workflow selected (or available), then an alert is shown. 
                // If the Record does exist, then we pull up the record information in the Edit Screen and the Workflow
                // A workflow Selector is shown, with the default ID selected as the Record's own
                // e.g. open add a new person screen, then the default workflow's primary record will be the person's 
                // id.
                ContentBox workflowBox = this.WorkflowScreen;
                if (_isNew  || EntryGroups[0] == null || EntryGroups[0].getRecord == null )
                    this.FillWorkflowScreen(null);
                else
                    FillWorkflowScreen(EntryGroups[0].getRecord);
                v.Add(workflowBox);

            }
            return v;
        }
        
        public virtual void BeforeSave(EntryGroup screen)
        {
            // Each Child Override this method to add additional functionality into the 
            // Quering Builing Functions interface.
            // For example an Entity built for the complicated datapage, need work to be 
            // performed prior to the record being attached to the Entity in order to 
            // save the object.
        }

        /// <summary>
        /// Called from base class after objects data has been commited... this can be used to 
        /// do some extra work to comit relationshipts.
        /// </summary>
        public virtual void AfterSave(EntryGroup screen)
        {
        }

        public virtual void AddSaveButton()
        {
            if (SaveButton)
            {
                // The button sets the hidden mode field to the numeric value of Mode.Save, and
                // BuildContents reads that value on the next post.
                string url = "javascript:document.EntryForm.HiddenMode.value=" + Convert.ToString(Convert.ToInt32(Mode.Save)) + ";";
                AddSubmitButton("Save", "Save.gif", url);
            }
        }


        /// <summary>
        /// Builds the actual screen. Here all locking and other logic can be added. Basically, there is
        /// no logic for showing workflows. Locking must be handled here.
        /// </summary>
        public virtual void BuildScreen()
        {
            if (Mode == Mode.Edit)
            {
                // A lock is taken only for an existing record; -1 means there is no record yet.
                if (Id != -1)
                {
                    string errorMessage = "";
                    // Appending "" turns a null result into an empty string, so an empty string
                    // means the lock was taken.
                    errorMessage = Dispatch.GetLock(EntityName, Id) + "";
                    // Be carefull with lock messages being written as errors
                    if (errorMessage != "")
                    {
                        AddError(errorMessage);
                    }
                }
                //this will call the base class and read the

                base.BuildContents();
                AddSaveButton();
                AddDeleteButton();
                AddCancelButton();

            }
            else
            {
                base.BuildContents();
            }
        }




    }
}
