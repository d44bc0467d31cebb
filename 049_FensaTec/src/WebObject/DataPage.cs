using System;
using FensaTec.Controls;
using FensaTec.Utils;
using FensaTec.Errors;
using FensaTec.Wrapper;
using FensaTec.Data;
using FensaTec.Blocks;
using FensaTec.UI;
using Sage;


namespace FensaTec.WebObject
{
	/// <summary>
	/// This class manages a page of Metabase details.
	/// </summary>
	public class DataPage : DataPageBase
	{
		/// <summary>
		/// ID of the current Metabase record.
		/// </summary>
		[Obsolete("This property will not be used")]
		public int Key;
		/// <summary>
		/// Is the page in edit mode?
		/// </summary>
		[Obsolete("Use the property Mode if necessary")]
		public bool EditMode;
		/// <summary>
		/// Both buttons are shown by default until turned off.
		/// </summary>
		private bool _continueButton = true;
		private bool _editButton = true; 
		/// <summary>
		/// The name of the method to call when the Continue button is clicked
		/// </summary>
		public string ContinueMethod  = "RunListPage";
		
		///<summary>
		/// Constructor method
		/// </summary>
		/// <param name ="entityName">name of the entity (Table)</param>
		/// <param name ="idField">name of the ID field of the entity (Table)</param>
		public DataPage(string entityName, string idField) : this(entityName, idField, "")
		{}

		/// <summary>
		/// Constructor method
		/// </summary>
		/// <param name ="entityName">Name of the entity (Table)</param>
		/// <param name ="idField">Name of the ID field of the entity (Table)</param>
		/// <param name ="screenName">Name of the screen</param>
		public DataPage(string entityName, string idField, string screenName) : base(entityName, idField, screenName)
		{
			this._dataPageType = "DataPage";
		}

		/// <summary>
		///  Show the Continue Button?
		/// </summary>
		public bool ContinueButton 
		{
			get {return _continueButton;}
			set {_continueButton = value;}
		}

		/// <summary>
		/// Gets the information if this is a response a workflow button click.
		/// </summary>
		public bool isWorkflowPostBack 
		{
			get	
			{
				string test = Dispatch.EitherField("posWF");
				// Only the exact value "1" counts as a workflow post back; any other value or
				// absence gives false.
				return (test == "1"); //presence of posWF indicates that we are being called via a dfn
			}
		}

		/// <summary>
		/// Show the Edit Button?
		/// </summary>
		public bool EditButton 
		{
			get {return _editButton; }
			set {	_editButton = value; }
		}

		/// <summary>
		/// Adds a standard Continue Button to the Button bar if <see cref="DataPage.ContinueButton"/> is true.
		/// </summary>
		public virtual void AddContinueButton() 
		{
			if (this.ContinueButton) 
			{
				string url = this.UrlDotNet(this.ThisDotNetDll, this.ContinueMethod);
				AddUrlButton("Continue", "Continue.gif", url);
			}
		}
		
		/// <summary>
		/// Adds an Edit Button.
		/// </summary>
		public virtual void AddEditButton() 
		{
			// The Edit button needs both the flag and the current user's edit rights for this
			// record's territory, assignment and creator.
			if (EditButton && CurrentUser.IsInRange(
				PermissionType.Edit, EntityName, TerritoryId, AssignedToUserId, AssignedToTeamId, CreatedByUserId)) 
			{
				string url = this.UrlDotNet(this.ThisDotNetDll, this.EditMethod);
				AddUrlButton("Edit", "Edit.gif", url);
			}
		}
		
		/// <summary>
		/// Builds the page contents.
		/// </summary>
		public override void BuildContents()
		{
			try 
			{
				base.BuildContents();
				// Edit, Continue and workflow buttons are added only in View mode, after the base
				// contents.
				if (Mode == Sage.Mode.View)	
				{
					AddEditButton();
					AddContinueButton();
					if (UseWorkflow) 
					{
						AddWorkflowButtons(EntityName);
					}
				}
			} 
			catch (FensaTecException e) 
			{
				CRMWrapper.LogDotNetErrorMessage("DataPage", "BuildContents", e.Message);
				// Already a FensaTecException, so it is logged and thrown again rather than wrapped
				// a second time.
				throw e;
			}
			catch (Exception e) 
			{
				CRMWrapper.LogDotNetErrorMessage("DataPage", "BuildContents", e.Message);
				// Any other exception is wrapped in a FensaTecException with the build error
				// caption, keeping the original as the inner exception.
				throw new FensaTecException(Captions.sCap_DotNetBuildError, e);
			}
		}
		
		/// <summary>
		/// Get HTML for a group of EntryGroup 
		/// </summary>
		/// <remarks>
		/// this method must be overriden to allow customisation in derived classes.
		/// </remarks>
		[Obsolete("Use the method ToUIObject")]
		public virtual string EntryGroups_GetHtml(Mode iMode, DataSource source)
		{
			foreach (EntryGroup eg in EntryGroups)
			{
				eg.Mode = iMode;
				// Groups that already have a record keep it and are not filled again.
				if (!eg.hasRecord) eg.Fill(source);
			}
			return this.ToUIObject().ToHtml();
		}
		
		/// <summary>
		/// Get HTML for a group of entry groups from  a Record 
		/// </summary>
		/// <remarks>
		/// This method must be overridden to allow for
		/// customisation in derived classes.
		/// </remarks>
		[Obsolete("Use the method ToUIObject")]
		public virtual string EntryGroups_GetHtml( Mode iMode, Record info)
		{
			foreach (EntryGroup eg in EntryGroups)
			{
				eg.Mode = iMode;
				if (!eg.hasRecord) eg.Fill(info);
			}
			return this.ToUIObject().ToHtml();
		}

		/// <summary>
		/// Gives you all the names of the Entry group in the page.
		/// </summary>
		/// <returns> 
		/// String[] Array of Strings of the EntryGroupNames
		/// </returns>
		[Obsolete("This will not allow set ")]
		public string[] EntryGroupNames
		{
			get 
			{
				string[] entryGroupNames = new string[EntryGroups.Count];
				for(int i = 0; i < EntryGroups.Count; i ++)
				{
					entryGroupNames[i] = EntryGroups[i].Title;
				}
				return entryGroupNames;
			}
			// Assignments are ignored; the names are always read from the entry group titles.
			set {}
		}

		
		/// <summary>
		/// Populates the Screens Array with the correct details.
		/// </summary>
		[Obsolete("This method is obsotete")]
		public void Screens_FillScreensArray()
		{
		}
		
		/// <summary>
		/// Get the HTML for the title text
		/// </summary>
		[Obsolete("This method will not be used.")]
		public virtual void AddMainTitle()
		{
		}
	}
}
