using System;
using FensaTec.Utils;
using FensaTec.WebObject;
using FensaTec.Wrapper;
using FensaTec.Data;
using FensaTec.HTML;
using FensaTec.Blocks;
using FensaTec.UI;
using System.Text;
using Sage;

namespace FensaTec.WebObject
{
	public abstract class Web : MarshalByRefObject
	{
		#region fields
		protected Mode _modeDefault;
		#endregion fields
		/// <summary>
		/// The FensaTec Webobject. Use BuildContents to render html to the screen.
		/// </summary>
		/// <summary>
		/// Override BuildContents to build up a web screen.
		/// Content should be added with StringBuilder sbForm or sbList. Other areas such as sbTitle or sbHeaderContent
		/// can also be written to.
		/// The BuildContents writes to the fields sbForm or sbList and then should use addcontent to append the 
		/// </summary>
		public abstract void BuildContents();

		private string fThisDotNetFunction = "";

		/// <summary>
		/// Returns the ICrmWebObject  - rarely used since the fields it returns are accesssed by helper methods.
		/// </summary>
		private ICrmWebObject CrmWebPage{get{return  CRMWrapper.ICrmWebPage;}}

		/// <summary>
		/// The html builder. Used with the mode to build menus etc.
		/// </summary>
		public HTMLBuilder HTML{get{return CRMWrapper._HTMLBuilder;}}

		/// <summary>
		/// Returns the metadata object - used for accessing tableInfo and related objects.
		/// </summary>
		public Metadata Metadata{get{return CRMWrapper._metadata;}}

		/// <summary>
		/// The current use session. Used for accessing information about the current user.
		/// </summary>
		public UserSession CurrentUser{get{return CRMWrapper._userSession;}}

		/// <summary>
		/// The dispatch object. Used for setting requests and accessing comamnd line parameters
		/// </summary>
		protected Dispatch Dispatch{get{return CRMWrapper._dispatch;}}

		/// <summary>
		/// The keys object. Holds the key number of the fields the webpage is entered with. e.g. contact, new, number=3 is keys[1] = 3; keys[0] = 1
		/// </summary>
		public Keys Keys{get{return CRMWrapper._keys;}}

		private string _entityName = "";

		private int _mode = -1;

		/// <summary>Text a page puts before its screen; DataPageBase renders it above the form.</summary>
		public StringBuilder BodyContents { get; } = new StringBuilder();

		/// <summary>
		/// The html output mode. MODE_NONE, MODE_ADD, MODE_BULK, MODE_CONTENT_ONLY, MODE_DETAIL, MODE_DETAIL_READONLY, MODE_DIALOG, MODE_DISPLAY_EDIT_MESSAGE, 
		/// MODE_DISPLAY_NEW_MESSAGE, MODE_EDIT, MODE_EXPORT, MODE_LIST, MODE_LIST_ASC, MODE_LIST_DESC, MODE_LOOKUP, MODE_NEXTPAGE, MODE_NEXTPAGE_ASC, 
		/// MODE_SALES, MODE_SAVE, MODE_SEARCH, MODE_UPDATE.	
		/// </summary>
		public Mode Mode
		{
			get 
			{
				// _mode starts at -1, which marks it as not yet resolved. The first read takes
				// HiddenMode from the request and falls back to _modeDefault when that field is
				// missing or not an integer. The result is cached, so later request values are
				// ignored. Assigning Mode skips the lookup entirely.
				if(_mode == -1)//Set first time Mode requested.
				{

					int mode;
					if(int.TryParse(this.Dispatch.EitherField("HiddenMode"),out mode))
					{
						this._mode = mode;
					}
					else
					{
						// A subclass should set _modeDefault before Mode is first read, because
						// the fallback is read only once and then cached in _mode.
						this._mode = (int)this._modeDefault;
					}
				}
				return (Mode)_mode; 
			}
			// Assigning the setter to -1 resets the cache, so the next get parses HiddenMode
			// again.
			set {_mode = (int)value;}
		}

		private string _thisDotNetDll = "";

		/// <summary>
		/// The current entity name. 
		/// </summary>
		public string EntityName
		{
			get{return _entityName;}
			set{_entityName = value;}
		}

		/// <summary>
		/// The current dotnet dll name e.g. sbsob001.dll
		/// </summary>
		public string ThisDotNetDll
		{
			get
			{
				// An empty string means not yet loaded. If the request has no DotNetDllName value,
				// Content returns empty and the lookup is repeated on every read.
				if( _thisDotNetDll == "")
				{
					_thisDotNetDll = this.Content(CRMWrapper.EnumToConst(FieldNames.DotNetDllName));
				}
				return _thisDotNetDll;
			}
		}

		/// <summary>
		/// Returns the parameter specifying which dotNetFunction to execute.
		/// </summary>
		public string ThisDotNetFunction
		{
			get
			{
				// Same lazy load as ThisDotNetDll. An empty result is not cached, so it is looked
				// up again on the next read.
				if(fThisDotNetFunction == "")
				{
					fThisDotNetFunction = this.Content(CRMWrapper.EnumToConst(FieldNames.DotNetFunction));
				}
				return fThisDotNetFunction;
			}
		}

		private string fContentIdField = "";
		private string fIdField = "";

        /// <summary>
        /// Change the field used at the primary key during page processing.
        /// </summary>
		public string IdField
		{
			get
			{
				return fIdField;
			}
			set
			{
				fIdField = value;
				// ContentIdField follows IdField only while it is still empty. Once either one has
				// been set, changing IdField leaves ContentIdField as it was.
				if(fContentIdField == "")//Ensure they match
					fContentIdField = value;
			}
		}

		/// <summary>
		/// //The value returned from Content(key_word) also uses ContentIdField to lookup the key
		/// </summary>
		public string ContentIdField
		{
			get
			{
				return fContentIdField;
			}
			set
			{
				fContentIdField = value;
			}
		}

		/// <summary>
		/// BeenThere - if the webpage's action has been requestesd beendthere = True.
		/// </summary>
		public bool BeenThere 
		{
			get
			{
				return CrmWebPage.BeenThere();
			}
			set
			{
				CrmWebPage.SetBeenThere(value);
			}
		}

		/// <summary>
		/// Content returns the associated value from the dispatch object.
		/// </summary>
		/// <param name="fieldName"></param>
		/// <returns></returns>
		public string Content(string fieldName)
		{
			string result= CrmWebPage.Content(fieldName);
			// Null from the page object is mapped to string.Empty, so callers can compare against
			// "" without a null check.
			return result == null ? string.Empty : result;

		}

		
		/// <summary>
		/// AddContent appends the content to the body of the page. 
		/// </summary>
		/// <param name="contentString"></param>
		public void AddContent(string contentString)
		{
			CrmWebPage.AddContent(contentString);
		}
		
		/// <summary>
		/// AddContent appends the content to the body of the page. The static UIObject renders it as html.
		/// </summary>
		/// <param name="value"></param>
		public void AddContent(UIObject value)
		{
			this.AddContent(value.ToHtml());
		}
		
		/// <summary>
		/// AddContent appends the content to the body of the page. The the table cell is wrapped in a span class= crmStyle so the correct
		/// css is used to render the text.
		/// </summary>
		/// <param name="contentString"></param>
		/// <param name="crmStyle"></param>
		public void AddContent(string contentString, string crmStyle)
		{
			// The style is written unquoted into the class attribute, so it must be a single
			// token. The content is inserted as-is and is not HTML-encoded.
			CrmWebPage.AddContent("<span class= "+crmStyle+">"+contentString+"</span>");
		}

		/// <summary>
		/// AddButtonContent is used to add information to the buttons.
		/// </summary>
		/// <param name="Content"></param>
		public void AddButtonContent(string content)
		{
			CrmWebPage.AddButtonContent(content);
		}

		/// <summary>
		/// Adds  a button with a javascript popup. If the button is pressed shows a popup with the choices "Yes" or "No".
		/// Calls AddSubmitButton internally.
		/// </summary>
		/// <param name="Caption">The text on the button.</param>
		/// <param name="image">The button image.</param>
		/// <param name="question">Question that appears in the Javascript popup.</param>
		public void AddConfirmButton(string caption,string image,string question)
		{
			// Only the question passes through GetJsString. The call ends in a space, and the
			// result goes to the button's onSubmit handler.
			var onSubmit = "confirm('"+GetJsString(question)+"') ";
			AddSubmitButton(caption,image,onSubmit);
		}
		
		/// <summary>
		/// Adds a button with a javascript pop up. If the button is pressed and confirmed by the user, the HiddenAction field is set to fieldValue.
		/// Typically use to change the state between Edit, Add, New, Delete etc.
		/// </summary>
		/// <param name="caption"></param>
		/// <param name="image"></param>
		/// <param name="question"></param>
		/// <param name="fieldName"></param>
		/// <param name="fieldValue"></param>
		public void AddConfirmButton(string caption,string image,string question,string fieldName,string fieldValue)
		{
			// fieldName and fieldValue are placed into the script without escaping. fieldName must
			// be the name of an element in the first form on the page, and fieldValue must not
			// contain a single quote.
			var url = "javascript:if(confirm('"+GetJsString(question)+"')) { document.forms[0]."+fieldName+".value = '"+fieldValue+"'; document.forms[0].submit(); }";
			AddUrlButton(caption,image,url);
		}
		
		/// <summary>
		/// Add a form submit button 
		/// </summary>
		/// <param name="caption">The caption  displayed on the button.</param>
		/// <param name="image">The image displayed on the button.</param>
		/// <param name="onSubmit">A string which is placed in the html field onSubmit</param>
		public void AddSubmitButton(string caption,string image,string onSubmit)
		{
			CrmWebPage.AddSubmitButton(caption,image,onSubmit);
		}

		/// <summary>
		/// Adds a submit button. When pressed sets the field fieldName to the value fieldValue.
		/// Typically used to change the state between Edit, Add, New, Delete etc.
		/// </summary>
		/// <param name="caption"></param>
		/// <param name="image"></param>
		/// <param name="fieldName"></param>
		/// <param name="fieldValue"></param>
		public void AddSubmitButton(string caption,string image,string fieldName,string fieldValue)
		{
			// Neither value is escaped. A value with a single quote ends the JS string literal
			// early.
			var onSubmit = "javascript:document.forms[0]."+fieldName+".value='"+fieldValue+"';";
			AddSubmitButton(caption,image,onSubmit);
		}

		/// <summary>
		///  Add a submit button which preforms a Url command.
		/// </summary>
		/// <param name="caption">The caption  displayed on the button.</param>
		/// <param name="image">The image displayed on the button.</param>
		/// <param name="url">Any string written to the field onClick.</param>
		public void AddUrlButton(string caption,string image,string url)
		{
			CrmWebPage.AddUrlButton(caption,image,url);
		}
		
		/// <summary>
		///  Add a submit button. Used with Workflow and Custom Entity functions. Displays the standard Save, Cancel and Next Buttons.
		/// </summary>
		/// <param name="entityName"></param>
		public void AddWorkflowButtons(string entityName)
		{
			CrmWebPage.AddWorkflowButtons(entityName);
		}
		
		/// <summary>
		///  Adds the string errorString to the current list of errors displayed to the user. e..g Validation errors.
		/// </summary>
		/// <param name="errorString"></param>
		public void AddError(string errorString)
		{
			CrmWebPage.AddError(errorString);
		}
		
		/// <summary>
		/// Adds string to the HTML header.
		/// </summary>
		/// <param name="html"></param>
		public void AddToHeader(string html)
		{
			CrmWebPage.AddToHeader(html);
		}

		/// <summary>
		/// Adds string to the header area of the html. 
		/// </summary>
		/// <param name="content"></param>
		public void AddHeaderContent(string content)
		{
			CrmWebPage.AddHeaderContent(content);
		}

		/// <summary>
		/// Adds content to the head of the html document e.g. Javascript goes here.
		/// </summary>
		/// <param name="script"></param>
		public void AddHeaderScript(string script)
		{
			CrmWebPage.AddHeadScript(script);
		}

		/// <summary>
		///  Adds the string infoString to the current list of  information messages  displayed to the user. 
		/// </summary>
		/// <param name="infoString"></param>
		public void AddInfo(string infoString)
		{
			CrmWebPage.AddInfo(infoString);
		}
		
		/// <summary>
		/// Adds javascript to the title of the frame in mode <%sales%> or Admin mode.
		/// </summary>
		/// <param name="string"></param>
		public void AddTopContent(string topString)
		{
			CrmWebPage.AddTopContent(topString);
		}


		/// <summary>
		///  Adds content to the top of the html form.
		/// </summary>
		/// <param name="value"></param>
		public void AddTopContent(UIObject value)
		{
			AddTopContent(value.ToHtml());
		}

        /// <summary>
        /// Creates a new entity object for custom entities. Used with Entity.LookupCode or Entity.LookupList
        /// </summary>
        /// <param name="entityName">The entity name e.g. MTC001 for a Custom Entity named MTC001</param>
        /// <returns>An entity object</returns>
        [Obsolete("Use: new Entity(entityName)")]
        public Entity CreateEntity(string entityName)
        {
            var entity = new Entity(entityName);
            return entity ;
        }

        /// <summary>
        ///  Creates a new appointment communication entity with initial values set for the start date, start time
        ///  and duration (i.e. end time). All values can be overriden.
        /// </summary>
        /// <returns>An Entity object containg the partially filled in comm communication entity.</returns>
		public virtual CommunicationEntity CreateAppointment()
		{
            var entity = new CommunicationEntity(CrmWebPage.CreateEntity("communication"));

			// The default appointment runs from now until 30 minutes later, using the server's
			// local clock. Both times are read separately, so the end is 30 minutes after a
			// slightly later instant.
			entity.SetField("comm_datetime",DateTime.Now);
            entity.SetField("comm_todatetime", DateTime.Now.AddMinutes(30));
			entity.SetField("comm_action","Meeting");
			entity.SetField("Comm_type","Appointment");
			entity.SetField("Comm_Status","Pending");
			entity.SetField("Comm_Priority","Normal");

			return entity;
		}

        /// <summary>
        /// Creates a new task communication entity. All values can be overwriten.
        /// </summary>
        /// <returns>An Entity object containing the partially filled communication task entity.</returns>
		public virtual CommunicationEntity CreateTask()
		{
            // No dates are set here, unlike CreateAppointment. The caller provides any due time.
            var entity = new CommunicationEntity(CrmWebPage.CreateEntity("communication"));
			entity.SetField("comm_action","ToDo");
			entity.SetField("Comm_type","Task");
			entity.SetField("Comm_Status","Pending");
			entity.SetField("Comm_Priority","Normal");
			return entity;
		}

        /// <summary>
        /// Returns the first entity found with the matching field value.
        /// </summary>
        /// <param name="tableName">The name of the table e.g. person or opportunity</param>
        /// <param name="fieldName">The name of the field e.g. per_id</param>
        /// <param name="fieldValue">The value of the field e.g. 2</param>
        /// <returns>The entity found or null if not found.</returns>
		public Entity FindEntity(string tableName,string fieldName,string fieldValue)
		{
			IeWareEntity ent = CrmWebPage.FindEntity(tableName, fieldName, fieldValue);
			return (ent==null?null:new Entity(ent));
		}

        /// <summary>
        /// Returns the current record found with the matching primary key.
        /// </summary>
        /// <param name="tableName">he name of the table e.g. person or opportunity</param>
        /// <returns>A record object or null if not found.</returns>
		public Record FindCurrentRecord(string tableName)
		{
			IeWareRecord rec = CrmWebPage.FindCurrentRecord(tableName);
			return (rec==null?null:new Record(rec));
		}
		
        /// <summary>
        /// Returns the current entity found with the matching primary key.
        /// </summary>
        /// <param name="entityName">The name of the entity</param>
        /// <returns>An entity object.</returns>
		public Entity FindCurrentEntity(string entityName)
		{
			// Keys[0] holds the index of the current key, and Keys[keypos] holds that key's value.
			// For example, with keys[0]=1 and keys[1]=3, the lookup is the table's IdField equal
			// to 3.
			int keypos = Keys[0];
			TableInfo info = Metadata.GetTableInfo(entityName);
			// An unknown entity name returns null here rather than throwing.
			if(info==null) return null;
			return this.FindEntity(entityName,info.IdField,Convert.ToString(Keys[keypos]));
		}
		
        /// <summary>
        /// Returns a record found with the passed WHERE clause.
        /// </summary>
        /// <param name="tableName">The name of the table e.g. person or opportunity</param>
        /// <param name="whereClause">The WHERE clause   per_con_id = 3 </param>
        /// <returns>A record object or null if not found.</returns>
		public Record FindRecord(string tableName,string whereClause)
		{
			IeWareRecord rec = CrmWebPage.FindRecord(tableName,whereClause);
			return (rec==null?null:new Record(rec));
		}

		
        /// <summary>
        /// Returns a context info string e.g. phone_number or web site.
        /// </summary>
        /// <param name="context">The context information e.g. phone_number, web_site, entity, screen, baseurl</param>
        /// <returns>Appropriate context value</returns>
		public string GetContextInfo(string context)
		{
			return CrmWebPage.GetContextInfo(context,"","");
		}

        /// <summary>
        /// Returns a context info string e.g. phone_number or web site.
        /// </summary>
        /// <param name="context">The context information e.g. phone_number, web_site, entity, screen, baseurl</param>
        /// <param name="fieldname">The fieldname e.g. code. Only used for screen context.</param>
        /// <returns>Appropriate context value</returns>
		public string GetContextInfo(string context,string fieldname)
		{
			return CrmWebPage.GetContextInfo(context,fieldname,"");
		}

        /// <summary>
        /// Returns the URL of the top frame for this Custom entity given the custom entity name.
        /// </summary>
        /// <param name="sEntityName">Name of the custom entity</param>
        /// <returns>Url of the first page.</returns>
		public string GetCustomEntityTopFrame(string sEntityName)
		{
			return CrmWebPage.GetCustomEntityTopFrame(sEntityName);
		}
		
        /// <summary>
        /// Useful for escaping Javascript. Call before adding field values to the Javascript.
        /// </summary>
        /// <param name="inString">Input String</param>
        /// <returns>String that can be safely added to Javascript.</returns>
        public virtual string GetJsString(string inString)
        {
            return CrmWebPage.jsReady(inString);
        }

        /// <summary>
        /// Returns the next primary key for the given table.
        /// The next key number, which is generated by SQL Server using the built-in function, NEXTID
        /// </summary>
        /// <param name="tableName"></param>
        /// <returns></returns>
        public int GetNextId(string tableName)
        {
            return CrmWebPage.GetNextId(tableName, "", "", "", "", "");
        }
        /// <summary>
        ///  Returns the next primary key for the given table.
        /// The next key number, which is generated by SQL Server using the built-in function, NEXTID.
        /// This function looks up a key stored in a different  database e.g. from a custom entity file.
        ///
        /// </summary>
        /// <param name="tableName">The table name e.g. person or my_opportunity if a custom entity</param>
        /// <param name="driver">The odbc driver name e.g. SQL Server</param>
        /// <param name="server">The sql server name e.g. localhost</param>
        /// <param name="databaseName">The database name</param>
        /// <param name="userName">The database username</param>
        /// <param name="password">The database password</param>
        /// <returns></returns>
		public int GetNextId(string tableName, string driver, string server, string databaseName, string userName, string password)
		{
            return CrmWebPage.GetNextId(tableName, driver, server, databaseName, userName, password);
		}

        /// <summary>
        /// Returns a selection query object used with sql select statements.
        /// </summary>
        /// <returns></returns>
		public QuerySelect GetQuery()
		{
			IeWareQuery q = CrmWebPage.GetQuery();
			return (q==null?null:new QuerySelect(q));
		}
		/// <summary>
        /// Interpret's Button Bar Xml and calls ICrmWebpage.AddWorkflowButtons
		/// </summary>
        public virtual void GetTabs()
        {
            this.GetTabs("");
        }

        public void GetTabs(string groupName)
        {
            CrmWebPage.GetTabs(groupName);
        }

		/// <summary>
		///  Adds a table indentation between other text
		/// </summary>
		/// <param name="Caption"></param>
		
		public void AddTabHead(string Caption)
		{
			CrmWebPage.AddTabHead(Caption);
		}

        /// <summary>
        /// Write debugging information to the current log file in directory %inetput%\logfiles. Calls the ICrmWebObject.LogMessage.
        /// </summary>
        /// <param name="message">The string to display on the log file</param>
        /// <returns>True if it works does nothing</returns>
		public Boolean LogMessage(string message)
		{
			// Writes to the ExternalMSG log at level 5, the same level as the three-argument
			// overload with those values.
			return CRMWrapper.LogMessage("ExternalMSG", message, 5);
		}

        /// <summary>
        /// Write debugging information to the current log file in directory %inetput%\logfiles. Calls the ICrmWebObject.LogMessage.
        /// </summary>
        /// <param name="message">The string to display on the log file</param>
        /// <param name="level">The debug level.</param>
        /// <returns></returns>
		public Boolean LogMessage(string message, int level)
		{
			return CRMWrapper.LogMessage("ExternalMSG", message, level);
		}
        
        /// <summary>
        /// Write debugging information to the log 'file in directory %inetput%\logfiles. Calls the ICrmWebObject.LogMessage.
        /// </summary>
        /// <param name="fileName">The  name of the log file to which the message is written</param>
        /// <param name="message">The string to display on the log file</param>
        /// <param name="level">The debug level.</param>
        /// <returns>True if it works - does nothing.</returns>
		public Boolean LogMessage(string fileName, string message, int level)
		{
			// Returns false without throwing when there is no page object, so it can be called
			// during setup.
			if(CrmWebPage==null) return false;
			return CrmWebPage.LogMessage(fileName, message, level);
		}

        /// <summary>
        /// Mailmerges information
        /// </summary>
        /// <param name="templatePath"></param>
        /// <param name="type"></param>
        /// <param name="database"></param>
        /// <param name="sql"></param>
        /// <param name="nextUrl"></param>
        /// <param name="failUrl"></param>
        /// <param name="notSavedUrl"></param>
        /// <param name="emailSubject"></param>
        /// <param name="saveTemplateTitle"></param>
        /// <param name="saveDocName"></param>
        /// <param name="saveDocDir"></param>
        /// <param name="templateName"></param>
        /// <returns></returns>
		public string MailMerge(string database, string sql,string action, string userOptions,
			string save,string docLibPath,string print,string templatePath,string namedTemplate, string nextUrl, string failUrl, string notSavedUrl, string emailSubject, 
			string saveTemplateTitle, string saveDocName, string saveDocDir, string templateName)
		{
			// The page object must already exist. Unlike LogMessage, this overload throws instead
			// of returning an empty result.
			if(CrmWebPage==null) {
				throw new Exception("MailMerge called before webpage set");
			}
			return CrmWebPage.MailMerge(database, sql,action, userOptions,save,docLibPath,print,
				templatePath,namedTemplate, nextUrl, failUrl, notSavedUrl, emailSubject, saveTemplateTitle, saveDocName, 
				saveDocDir, templateName);
		}
		
		public string MailMerge(string sql, string nextUrl, string failUrl, string notSavedUrl, string saveDocName,bool save)
		{
			// This shortcut uses the LetterOut action and takes the template path from the
			// DocTemplates parameter. save becomes "Y" or "N". The other options are left empty.
			return MailMerge(
				"",sql,"LetterOut","",save?"Y":"N",
				"","",Metadata.GetParam(ParamNames.DocTemplates), "",nextUrl,failUrl,notSavedUrl,"","",
				saveDocName,"",""
				);
		}
		public string MailMerge(string sql,string templatePath, string nextUrl, string failUrl, string notSavedUrl, string saveDocName,bool save)
		{
			// Same as the overload above, except the caller supplies the template path.
			return MailMerge(
				"",sql,"LetterOut","",save?"Y":"N",
				"","",templatePath, "",nextUrl,failUrl,notSavedUrl,"","",
				saveDocName,"",""
				);
		}

        /// <summary>
        /// The javascript to execute when the web page is loaded
        /// </summary>
        public string OnLoad
		{
			get
			{
				return CrmWebPage.OnLoad;
			}
			set
			{
				CrmWebPage.OnLoad = value;
			}
		}
        
        /// <summary>
        /// The javascript to execute when the web page is unloaded.
        /// </summary>
        public string OnUnLoad
		{
			get
			{
				return CrmWebPage.OnUnLoad;
			}
			set
			{
				CrmWebPage.OnUnLoad = value;
			}
		}

		/// <summary>
		/// Override this function to provide custom processing before the mode switch
		/// </summary>
		public virtual void PreBuildContents()
		{
		}

		/// <summary>
		/// Refreshes the information of the metadata object.
		/// </summary>
		public void RefreshMetata()
		{
			RefreshMetadata("");
		}
		
        
        /// <summary>
        /// Refreshes the infromation inthe metadata object.
        /// </summary>
        /// <param name="captionFamily">Only refresh if necessary e.g. caption category = Characaterstic refresh only it not already loaded</param>
		public void RefreshMetadata(string captionFamily)
		{
			CrmWebPage.RefreshMetadata(captionFamily);
		}

        /// <summary>
        /// Sets the keys object to key couples:  CONTEXT,keyvalue;
        /// </summary>
        /// <param name="contextString">The keys string e.g. PERSON,34;COMPANY,1234</param>
		public void SetContext(string contextString)
		{
			CrmWebPage.SetContext(contextString,0);
		}

        /// <summary>
        /// Sets the specified key to the the integer key value
        /// </summary>
        /// <param name="entityName">The key name</param>
        /// <param name="entityId">The entity id</param>
		public void SetContext(string entityName, int entityId)
		{
			CrmWebPage.SetContext(entityName,entityId);
		}

        /// <summary>
        /// Returns an URL to the dotNet dll thus url.dll?dotnetdllname = getcontent(sbdll004.dll)&dotnetfunction = sbdll004.
        /// </summary>
        /// <returns>A url with the dotnetdllname and dotnetfunction parameters</returns>
		public string UrlDotNet()
		{
			return(UrlDotNet(ThisDotNetDll, ThisDotNetFunction));
		}
		
        /// <summary>
        /// Returns an URL to the dotNet dll thus url.dll?dotnetdllname = fileName&dotnetfunction = functionName.
        /// </summary>
        /// <param name="fileName">Dot net dll file name</param>
        /// <param name="functionName">Dot net function name</param>
        /// <returns>A url with the dotnetdllname and dotnetfunction parameters</returns>
		public string UrlDotNet(string fileName, string functionName)
		{
			if(fileName == "")
				fileName =  ThisDotNetDll;
			// Builds the URL from action 432 and appends the DLL and function parameters. An empty
			// fileName falls back to the current DLL. An empty functionName is still appended,
			// with no value.
			string url = Url("432");
			url = url + "&" +CRMWrapper.EnumToConst(FieldNames.DotNetDllName)+  "=" + fileName;
			url = url + "&" +CRMWrapper.EnumToConst(FieldNames.DotNetFunction)+  "=" + functionName;
			return url;
		}

        /// <summary>
        /// Returns a url string based on the action passed e.g. LIST, NEW.
        /// </summary>
        /// <param name="action">The specified action</param>
        /// <returns>URL formatted string e.g. format.asp?action=hyperlink</returns>
		public virtual string Url(string action)
		{			
			string result = CrmWebPage.Url(action);
			// When ContentIdField is set, its current request value is carried on the URL. For
			// example, with ContentIdField "per_id" and value 5, the URL gets "&per_id=5".
			if(fContentIdField != "")
			{
				result = result+ "&"+fContentIdField +"="+Content(fContentIdField);
			}

			// "&func=baseUrl" is always appended last, after any id field.
			result = result + "&func=baseUrl";

			return result;
		}

        /// <summary>
        /// Formats the passed url string according to the keys object and jump to key parameters.
        /// e.g. format.asp?action=jump&jkey=1&key2=3.
        /// Used with QuerySelect interface see GetQuery.
        /// </summary>
        /// <param name="action">Standard CRM Action e.g. hyperlink LIST mode= NEXTPAGE_DESC usage *...</param>
        /// <param name="jumpKey">e.g. 3 means  third key in key list (Keys obj)index into keys for changing key values JUMP KEYS. </param>
        /// <param name="jumpKeyValue">New key value on JUMP key</param>
        /// <returns>
        /// URL formatted string e.g. format.asp?action=hyperlink&jkey=3&key1=4
        /// </returns>

		public string UrlSetKeys(string AAction, int AJumpKey, int AJumpKeyValue)
		{
			return CrmWebPage.UrlSetKeys(AAction,AJumpKey,AJumpKeyValue);
		}

        /// <summary>
        /// Formats the passed url string according to the keys object and jump to key parameters. 
        /// </summary>
        /// <param name="ACustomFileName">e.g. mypage.asp</param>
        /// <param name="AJumpKeyFieldName">name of the field the key will access e.g. "per_id"</param>
        /// <param name="AJumpKeyValue">value of the key passed in.</param>
        /// <returns></returns>
		public string UrlSetKeys(string ACustomFileName, string AJumpKeyFieldName, int AJumpKeyValue)
		{
			// The jump key is passed through the action string as "file?field=value", with jump
			// key index and value both 0. For example, ("mypage.asp","per_id",7) gives
			// "mypage.asp?per_id=7".
			string ExtraParams = ACustomFileName+"?"+ AJumpKeyFieldName+"="+ AJumpKeyValue.ToString();
			return CrmWebPage.UrlSetKeys(ExtraParams,0,0);
		}
		
        //This function returns a string that contains a URL that points to the passed URL and black hides a "Y"
        // parameter called popupWindow  once this URL is loaded, the function loadFullscreenPopup will look for an
        // on screen button with the CAPTION of Restore and call scrnRestorePopUp
		
        /// <summary>
        /// Compatability function - replace UrlForPopUpWindow with the other version
        /// This function returns a string that contains a URL that points to the passed URL and black hides a 'Y'
        /// parameter called popupWindow  once this URL is loaded, the  Javscript function loadFullscreenPopup will look for an
        /// on screen button with the CAPTION of Restore and call scrnRestorePopUp
        /// </summary>
        /// <param name="sUrl">url with parameters e.g. url.dll?action=list</param>
        /// <param name="sWindowName">name of the window</param>
        /// <param name="iHeight">height of the new window</param>
        /// <param name="iWidth">width of the new window}</param>
        /// <returns>Pop up URL</returns>
		public virtual string UrlForPopUpWindow(string sUrl, string sWindowName, int iHeight, int iWidth)
		{
			StringBuilder sbJavascript_n = new StringBuilder();
			StringBuilder sbJavascript = new StringBuilder();

			try
			{
				// create the java script to execute on the rate link sbJavascript_n = window.open();
				sbJavascript_n.Append("'");
				sbJavascript_n.Append(sUrl);
				// The popup flag is added with "&", so sUrl must already have a query string. The
				// whole URL is wrapped in single quotes, so it must not contain one.
				sbJavascript_n.Append("&"); 
				sbJavascript_n.Append(CRMWrapper.EnumToConst(FieldNames.PopupWindow)); 
				sbJavascript_n.Append("=Y'");
				sbJavascript.Append("javascript:void(window.open(");
				sbJavascript.Append(sbJavascript_n.ToString());
				sbJavascript.Append(",'");
				sbJavascript.Append(sWindowName);
				sbJavascript.Append("','scrollbars=yes,resizable=yes,width=");
				// Width is written before height in the features string, although the parameter
				// order is height first. For example, (h=300, w=400) gives "width=400,height=300".
				sbJavascript.Append(iWidth.ToString());
				sbJavascript.Append(",height=");
				sbJavascript.Append(iHeight.ToString());
				sbJavascript.Append("'));");

				return sbJavascript.ToString();
			}
			finally
			{
				sbJavascript_n = null;
				sbJavascript = null;
			}
		}
		
		

		
        /// <summary>
        /// This function returns a string that contains a URL that points to the passed URL and black hides a 'Y'
        /// parameter called popupWindow  once this URL is loaded, the Javscript loadFullscreenPopup will look for an
        /// on screen button with the CAPTION of Restore and call scrnRestorePopUp
        ///
        /// 
        /// NOTE: This Javascipt will not work with browser popup blockers on Firefox etc.
        /// </summary>
        /// <param name="sUrl">url with parameters e.g. url.dll?action=list</param>
        /// <param name="sWindowName">name of the window</param>
        /// <param name="sProperties">Any other JS pop up properties e.g. 'scrollbars=yes,resizable=yes,width=400,height=300;'</param>
        /// <returns>A string containg the javascript necessary to popup the window.</returns>
		public virtual string UrlForPopUpWindow(string sUrl, string sWindowName, string sProperties)
		{
			StringBuilder sbJavascript_n = new StringBuilder();
			StringBuilder sbJavascript = new StringBuilder();

			try
			{
				sbJavascript_n.Append("'");
				sbJavascript_n.Append(sUrl);
				sbJavascript_n.Append("&");
				sbJavascript_n.Append(CRMWrapper.EnumToConst(FieldNames.PopupWindow));
				sbJavascript_n.Append("=Y'");
				sbJavascript.Append("javascript:void(window.open(");
				sbJavascript.Append(sbJavascript_n.ToString());
				sbJavascript.Append(",'");
				sbJavascript.Append(sWindowName);
				sbJavascript.Append("','");
				// sProperties is inserted as-is inside single quotes. It must not contain a single
				// quote.
				sbJavascript.Append(sProperties);
				sbJavascript.Append("'));");

				return sbJavascript.ToString();
			}
			finally
			{
				sbJavascript_n = null;
				sbJavascript = null;
			}
		}

        /// <summary>
        /// Pops up a window with a specific height and width.
        /// </summary>
        /// <param name="sCaption">Button caption</param>
        /// <param name="sUrl">URL fragment e.g. mypage.asp?action=list</param>
        /// <param name="sImage">e.g. default.gif</param>
        /// <param name="iHeight">pop up windows height</param>
        /// <param name="iWidth">pop up windows width</param>
        /// <returns>URL fragment e.g. javascipt:new window onclick</returns>
		public virtual string PopUpWindowButton(string sCaption, string sUrl, string sImage, int iHeight, int iWidth)
		{
			StringBuilder sbOut = new StringBuilder();
			// Every button uses the window name "pop1", so opening a second such popup reuses the
			// same browser window.
			string csJavascript = UrlForPopUpWindow(sUrl, "pop1", iHeight, iWidth);
			// The image path is the install name followed directly by sImage. sImage needs its own
			// leading separator.
			string imageUrl = "/"+ Dispatch.InstallName + sImage;

			try
			{
				sbOut.Append("<table class=Button width=100><tr><td class=ButtonItem>");
				sbOut.Append("<table cellpadding=0 cellspacing=0 border=0><tr><td><a class=buttonitem HREF=\"");
				sbOut.Append(csJavascript);
				sbOut.Append("\">");
				sbOut.Append("<IMG SRC=\"" + imageUrl +"\"");
				sbOut.Append(" border=0 align=middle></a></td><td>&nbsp;</td><td><a class=buttonItem href=\"");
				sbOut.Append(csJavascript);
				sbOut.Append("\" >" + sCaption + "</a></td></tr></table>");
				return sbOut.ToString();
			}
			finally
			{
				sbOut = null;
			}
		}


        /// <summary>
        /// Override to help out users. Provide and implementation that handles the necessary URL fragment and pops open a window to show
        /// the associated help file.
        /// </summary>
        /// <param name="sFileName"></param>
		public virtual void AddHelpButton(string sFileName)
		{
			AddHelpButton(sFileName,true, false);
		}

        /// <summary>
        /// Override to help out users. Provide and implementation that handles the necessary URL fragment and pops open a window to show
        /// the associated help file.        
        /// </summary>
        /// <param name="aHelpFile"></param>
        /// <param name="aUseCaption"></param>
        /// <param name="aSmallButton"></param>
		public virtual void AddHelpButton(string aHelpFile, bool aUseCaption, bool aSmallButton)
		{
			CrmWebPage.AddHelpButton(aHelpFile,aUseCaption,aSmallButton);
		}

        /// <summary>
        /// Returns the same as addHelpButton.
        /// </summary>
        /// <param name="sFileName"></param>
        /// <returns></returns>
		public string GetHelpButton(string sFileName)
		{
			return GetHelpButton(sFileName,true, false);
		}

        /// <summary>
        /// Returns the contents of the Help Button so it can be combined with other text.
        /// </summary>
        /// <param name="aHelpFile"></param>
        /// <param name="aUseCaption"></param>
        /// <param name="aSmallButton"></param>
        /// <returns></returns>
		public string GetHelpButton(string aHelpFile, bool aUseCaption, bool aSmallButton)
		{
			return CrmWebPage.GetHelpButton(aHelpFile,aUseCaption,aSmallButton);
		}

        /// <summary>
        /// Formats a string from an  action keys object combination.
        /// </summary>
        /// <param name="action"></param>
        /// <param name="Keys"></param>
        /// <returns></returns>
		public string UrlFromKeys(string action, Keys Keys)
		{
			// The action and Keys arguments are not passed on. The URL is built only from the
			// wrapper's current keys.
			return CrmWebPage.UrlFromKeys(CRMWrapper.ICrmKeys);
		}
		

        /// <summary>
        /// Overrides a value in the query string.
        /// </summary>
        /// <param name="Name"></param>
        /// <param name="Value"></param>
		public void OverrideValue(string Name, string Value)
		{
			CrmWebPage.OverrideValue(Name,Value);

		}
		
		public void DontAddToHistory()
		{
			CrmWebPage.DontAddToHistory();
		}
		
		/// <summary>
		/// Override this function to validate the users fields.
		/// </summary>
		/// <returns></returns>
        public virtual bool Validate()
        {
        	return true;
        }

        /// <summary>
        /// Loads the block for particular blockname into the FensaTecBlock so that you 
        /// can provide the necessary overrides
        /// </summary>
		[Obsolete("Use the method Metada.GetBlock(string)")]
		public FensaTecBlock GetBlock(string blockName)
		{
			// The name is lower-cased before matching, so the cases below are case-insensitive.
			// Any unmatched name becomes a generic FensaTecBlock with the lower-cased name.
			blockName = blockName.ToLower();
			this.LogMessage("Web Getting Block: "+blockName);
			switch(blockName)
			{
				case "marquee":
					return new MarqueeBlock();
				case "message":
				case "messageblock":
					return new MessageBlock();
				case "file":
				case "fileblock":
					return new FileBlock();
				case "graphic":
				case "graphicblock":
					return new GraphicBlock();
				case "chart":
				case "chartblock":
					return new ChartGraphicBlock();
				case "pipeline":
					return new PipelineGraphicBlock();
				case "orgchart":
					return new OrgGraphicBlock();
				default:
					return new FensaTecBlock(blockName);
			}
		}

		[Obsolete("Use: new ChartGraphicBlock()")]
		public ChartGraphicBlock GetChartGraphicBlock()
		{
            var block = new ChartGraphicBlock();
			return block;
		}
		
		[Obsolete("Use: new ChartGraphicBlock(string)")]
		public ChartGraphicBlock GetChartGraphicBlock(string blockName)
		{
            var block = new ChartGraphicBlock(blockName);
			return block;
		}
		
		[Obsolete("Use: new OrgGraphicBlock()")]
		public OrgGraphicBlock GetOrgGraphicBlock()
		{
			OrgGraphicBlock block = new OrgGraphicBlock();
			return block;
		}
		
		[Obsolete("Use: new OrgGraphicBlock(blockName)")]
		public OrgGraphicBlock GetOrgGraphicBlock(string blockName)
		{
            var block = new OrgGraphicBlock(blockName);
			return block;
		}
		
		[Obsolete("Use: new PipelineGraphicBlock()")]
		public PipelineGraphicBlock GetPipelineGraphicBlock()
		{
            var block = new PipelineGraphicBlock();
			return block;
		}
		
		[Obsolete("Use: new PipelineGraphicBlock(blockName)")]
		public PipelineGraphicBlock GetPipelineGraphicBlock(string blockName)
		{
			var block = new PipelineGraphicBlock(blockName);
			return block;
		}
		
		[Obsolete("Use: new FileBlock()")]
		public FileBlock GetFileBlock()
		{
			var block = new FileBlock();
			return block;
		}
		
		[Obsolete("Use: new FileBlock(blockName)")]
		public FileBlock GetFileBlock(string blockName)
		{
			var block = new FileBlock(blockName);
			return block;
		}
		
		[Obsolete("Use: new GraphicBlock()")]
		public GraphicBlock GetGraphicBlock()
		{
			var block = new GraphicBlock();
			return block;
		}
		
		[Obsolete("Use: new GraphicBlock(blockName)")]
		public GraphicBlock GetGraphicBlock(string blockName)
		{
			var block = new GraphicBlock(blockName);
			return block;
		}
		
		[Obsolete("Use: new MarqueeBlock()")]
		public MarqueeBlock GetMarqueeBlock()
		{
			var block = new MarqueeBlock();
			return block;
		}
		
		[Obsolete("Use: new MarqueeBlock(blockName)")]
		public MarqueeBlock GetMarqueeBlock(string blockName)
		{
			var block = new MarqueeBlock(blockName);
			return block;
		}
		
		[Obsolete("Use: new MessageBlock()")]
		public MessageBlock GetMessageBlock()
		{
			var block = new MessageBlock();
			return block;
		}

		[Obsolete("Use: new MessageBlock(blockName)")]
		public MessageBlock GetMessageBlock(string blockName)
		{
			var block = new MessageBlock(blockName);
			return block;
		}

        ///<summary>
        /// Returns a record object derived from the metadata
        /// </summary>
        [Obsolete("Use: new Record(tableName)")]
        public Record CreateRecord(string tableName)
        {
            return new Record(tableName);
        }

        /// <summary>
		/// Returns a table object derived from the metadata with the underlying row set to the same row as the 
		/// current dispatch object. (The same row is used hence return Table and not recordset).
		/// </summary>
        [Obsolete("Use: new Record(tableName, machineName)")]
		public Record CreateRecord(string tableName, string machineName)
		{
			return new Record(tableName,machineName);
		}
		
		[Obsolete("Use the property Web.Keys")]
        public Keys GetKeys ()
        {
            // Returns a newly constructed Keys instance rather than the Keys property.
            Keys thisKeys = new Keys();
            return(thisKeys);
        }


		internal void AddFilterButton(String contentFields)
		{
			CrmWebPage.AddFilterButton(contentFields);
			
		}
		internal void SaveWorkflowNewScreen(string entityName)
		{
			CrmWebPage.SaveWorkflowNewScreenNet(entityName);
		}
		
		internal string GetWorkflowNewScreen(string entityName)
		{
			return CrmWebPage.GetWorkflowNewScreenNet(entityName);
		}
		
		internal string GetWorkflowEditScreen(string entityName,Record rec)
		{
			// rec must not be null, because its internal entity is passed straight to the page
			// object.
			return CrmWebPage.GetWorkflowEditScreenNet(entityName,rec.GetInternalEntity());
		}
		
		internal bool ValidateWorkflowNewScreen()
		{
			return CrmWebPage.ValidateWorkflowNewScreenNet();
		}
			
	}
}
