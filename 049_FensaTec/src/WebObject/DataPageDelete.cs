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
	public class DataPageDelete : DataPageEdit
	{

		public DataPageDelete(string entityName, string idField) :this(entityName,idField,"")
        {
        }

        public DataPageDelete(string entityName, string idField,string screenName): base(entityName, idField, screenName)
		{
			// The page first opens in PreDelete, which shows a confirmation; the Save mode posted
			// by the confirm button then does the delete.
			_modeDefault = Mode.PreDelete;
			//chage form save method.
			SaveMethod = "RunListPage";
            _dataPageType = "DataPageDelete";
        }

		#region "Entry"

		public override void BuildContents()
		{
			try 
			{
				bool saveWorked = true;
				if (Mode == Mode.Save) 
				{ 
					//Validate.
					if (this.Validate()) 
					{
						//Save
						if (SaveChanges()) 
						{
							AddContent("<script>window.location = '" + UrlAfterSave + "';</script>");
							saveWorked = false;
						}
					}
					else 
					{
						if (ShowValidationError) 
						{
							//throw exception
							AddError(Captions.sCap_ErrorValidationDelete);
						}
						// After a failed validation the page returns to the confirmation step
						// instead of Edit.
						Mode = Mode.PreDelete;
					}
							
				} 
					
				if (saveWorked) 
				{
					//chage form save method, also when the primary method is DELETEd we should nolonger save?
					BuildScreen();
				}

			} 
			catch (FensaTecException sex) 
			{
				CRMWrapper.LogDotNetErrorMessage("DataPageDelete", "BuildContents", sex.Message);			
				throw sex;
			}
			catch (System.Exception ex) 
			{
				CRMWrapper.LogDotNetErrorMessage("DataPageDelete", "BuildContents", ex.Message);			
				throw new FensaTecException(Captions.sCap_DotNetBuildError, ex);
			}
		}

        /// <summary>
        /// Builds the delete screen with some locking checks and calls base contents wit the relevant checks. 
        /// </summary>
		public override void BuildScreen() 
		{
			if (Mode == Mode.PreDelete) 
			{
				string errorMessage = "";
				// Appending "" turns a null lock message into an empty string, so only a real
				// message is shown as an error.
				errorMessage = this.Dispatch.GetLock(this.EntityName, this.Id) + "";
				// Be carefull with lock messages being written as errors
				if (errorMessage != "") 
				{
					AddError(errorMessage);
				}

				//this will read the recordObject.
				base.BuildScreen();
				AddConfirmDeleteButton();
				AddCancelButton();

			} 
			else 
			{
				base.BuildScreen();
			}
		}
        /// <summary>
        /// Main code transaction for the deletion of a record. This is overriden for child classes to save themselves but still do the general
        /// commit rollback and locking handling
        /// </summary>
		public virtual bool SaveChanges() 
		{
			Record info = null;
			bool wasSucessful = false;
			//start auto commit mode
			Dispatch.StartTransaction();
			try 
			{

				foreach (EntryGroup screen in EntryGroups) 
				{
					//Build The Primary Record for a insert.
					if (!screen.hasRecord) 
					{
						info = FindRecord(EntityName, IdField + " = " + Convert.ToString(Id));
						screen.Fill(info);
					}
					//Call the BeforeSave function to allow for Any changes or work before
					//saving to DB.
					BeforeSave(screen);
						
					//create a record object.
					screen.getRecord.DeleteRecord = true;
					//Weirdness, to make a deleting record you callsave changes on th Entity, what ever is in that 
					//Entity will be deleted.
					screen.getRecord.SaveChanges();
					//Save the Entity
					AfterSave(screen);				
				}
				wasSucessful = true;
			} 
			catch (System.Exception ex)
			{
				// Unlike the edit page, the exception is logged and shown as a page error here;
				// the caller sees a false return after the rollback.
				CRMWrapper.LogDotNetErrorMessage("DataPageDelete", "SaveChanges", ex.Message);	
				AddError(ex.Message);

			}
			finally 
			{
				if (wasSucessful)
				{
					Dispatch.Commit();
				}
				else
				{
					Dispatch.Rollback();
				}
				_saveSuccessful = wasSucessful;
				info = null;
				Dispatch.FreeLocks();
			}
			return wasSucessful; 
		}

        

		public virtual void AddConfirmDeleteButton() 
		{
			// Adds its own HiddenMode field and sets it by element id, since this screen may not
			// have the form field that the edit page uses.
			AddContent(HTML.InputHidden("HiddenMode", ""));
			string url = "javascript:document.getElementById('HiddenMode').value=" + Convert.ToString(Convert.ToInt32(Mode.Save)) + ";";
			AddSubmitButton("ConfirmDelete", "Delete.gif", url);
		}
		
		#endregion
	}
}
