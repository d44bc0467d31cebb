/*
 * Declares one static class whose members are all public static string fields, each set by an
 * initialiser to a literal, with no methods, so the class only supplies text to whatever code
 * reads it. Field names start with sFam_ or sCap_, and blank lines split the fields into groups
 * whose values share a theme, such as report errors, dashboard items or month names. The fields
 * are neither const nor readonly, so each read happens at run time, and any code may assign a new
 * value that every later reader in the process then sees. The runtime runs the initialisers before
 * the first field read, so no call order is required. Many values repeat under different names or
 * differ only by case or punctuation, so the field, not its text, is what tells two entries apart.
 */
namespace Sage {
	using System;

	/// <summary>
	/// Being static, the class cannot be created with new or derived from, and code reaches each
	/// field through the type, as in Captions.sCap_ButtonSave. With no static constructor, the
	/// runtime may run the initialisers below at any moment up to the first field access, in the
	/// order written, before any value is read.
	/// </summary>
	public static class Captions {

		#region Fields 

		/// <summary>
		/// The main-menu values are short single words, and several recur under other names: "New"
		/// is also in sCap_ButtonNew and sCap_New, "Synchronise" in sCap_Synchronise, and
		/// "UserPrefs" in sCap_TabUserPrefs. Assigning to one of these fields leaves its twins
		/// unchanged, and text compared by value cannot show which field it came from.
		/// </summary>
		public static string sFam_MainMenu = "MainMenu";
		public static string sCap_MenuFind = "Find";
		public static string sCap_MenuNew = "New";
		public static string sCap_MenuMyDesk = "MyDesk";
		public static string sCap_MenuTeamDesk = "TeamDesk";
		public static string sCap_MenuReportsAndLists = "ReportsAndLists";
		public static string sCap_MenuOutLook = "Outlook";
		public static string sCap_MenuSynch = "Synchronise";
		public static string sCap_MenuAdmin = "Admin";
        /// <summary>
        /// Unlike the menu fields around it, whose values drop the Menu part of the name
        /// (sCap_MenuFind holds "Find", sCap_MenuAdmin holds "Admin"), this one keeps it and holds
        /// "MenuOutBound". Deriving a menu value by stripping "sCap_Menu" from this field's name
        /// would give "OutBound", which is not the stored text.
        /// </summary>
        public static string sCap_MenuOutBound = "MenuOutBound";
		public static string sCap_UserPrefs = "UserPrefs";
		public static string sCap_UserSettingName = "UserSettingName";
		public static string sCap_UserSettingValue = "UserSettingValue";
        public static string sCap_SecurityClone = "SecurityClone";
		public static string sCap_WorkFlowRuleClone = "WorkFlowRuleClone";
		public static string sCap_MenuLogout = "Logout";
		public static string sCap_MenuHome = "Home";
        /// <summary>
        /// The value repeats the field name exactly, including the lower-case v and the capital R.
        /// Under ordinal comparison any other casing of these letters is a different string; only a
        /// case-insensitive comparison such as StringComparison.OrdinalIgnoreCase treats them as
        /// equal.
        /// </summary>
        public static string sCap_valbeRen = "valbeRen";
        /// <summary>
        /// The value adds "Rights" to the end of the field name, so an exact comparison against the
        /// shorter "NoCommunicationEdit" fails even though a Contains test for it succeeds.
        /// </summary>
        public static string sCap_NoCommunicationEdit = "NoCommunicationEditRights";
		
		/// <summary>
		/// Values in the column-name group follow two styles: six keep a prefix and underscore
		/// ("Phon_CountryCode", "Comm_Year"), while sCap_Phon_Number holds plain "Number" and
		/// sCap_Emai_EmailAddress holds "Email Address" with a space. The field name therefore does
		/// not predict the value's form.
		/// </summary>
		public static string sFam_ColNames = "ColNames";
		public static string sCap_Phon_CountryCode = "Phon_CountryCode";
		public static string sCap_Phon_AreaCode = "Phon_AreaCode";
		/// <summary>
		/// Despite its name this field holds "Number", the same text as sCap_Number; the field
		/// whose value is "Phon_Number" is sCap_PhoneNumberValue, declared among the mass-update
		/// fields near the end of the class.
		/// </summary>
		public static string sCap_Phon_Number = "Number";
		/// <summary>
		/// The only value in this group containing a space. sCap_EmailAddress, declared much later,
		/// holds "EmailAddress" with no space, so the two never compare equal.
		/// </summary>
		public static string sCap_Emai_EmailAddress = "Email Address";
		public static string sCap_Comm_Year = "Comm_Year";
		public static string sCap_Comm_Week = "Comm_Week";
		public static string sCap_Comm_Day = "Comm_Day";
		public static string sCap_Comm_Time = "Comm_Time";
		
		/// <summary>
		/// Entity family values mostly equal the field name after sFam_, but several are cut short:
		/// sFam_ECommunication holds the twelve-character "ECommunicati", sFam_ECaseProgress
		/// "ECaseProg", sFam_ESolutionProgress "ESolnProgress", sFam_EOpportunityProgress
		/// "EOppProg" and sFam_EOpportunityItem "EOppItem". A text search for the full word finds
		/// the field but never the stored value.
		/// </summary>
		public static string sFam_ECompany = "ECompany";
		public static string sFam_ECase = "ECase";
		public static string sFam_ESolution = "ESolution";
		public static string sFam_ESolutionProgress = "ESolnProgress";
		public static string sFam_EProduct = "EProduct";
		public static string sFam_ECaseProgress = "ECaseProg";
		public static string sFam_ECommunication = "ECommunicati";
		public static string sFam_EOpportunity = "EOpportunity";
		public static string sFam_EOpportunityProgress = "EOppProg";
		public static string sFam_EUserPrefs = "EUserPrefs";
		public static string sFam_EOpportunityItem = "EOppItem";
        public static string sFam_EMatchRules = "EMatchRules";

        //LeadEntities Begin
        public static string sFam_ELeadList = "ELeadList";
        /// <summary>
        /// The lead families mirror the ones above: sFam_ELeadProgress holds the shortened
        /// "ELeadProg", in the same way as "ECaseProg" and "EOppProg", while sFam_ELead and
        /// sFam_ELeadList hold their names unchanged.
        /// </summary>
        public static string sFam_ELead = "ELead";
        public static string sFam_ELeadProgress = "ELeadProg";
        //LeadEntities End
 
        //OutBoundEntities Begin
        public static string sFam_EWaveItemsGrid = "EWaveItemsGrid";
        /// <summary>
        /// The two outbound list values differ only by the word Not in the middle. A suffix test
        /// such as EndsWith("InList") is true for both, while an exact or Contains test for
        /// "EOutBoundInList" matches only the first, because in the second "EOutBound" is followed
        /// by "Not".
        /// </summary>
        public static string sFam_EOutBoundInList = "EOutBoundInList";
        public static string sFam_EOutBoundNotInList = "EOutBoundNotInList";
        //OutBoundEntities End

		public static string sFam_ERelatedCompanies = "ERelatedCompanies";
		/// <summary>
		/// Five related families start with "ERelated", and no other value in the class does, so a
		/// StartsWith("ERelated") test over all fields picks out exactly this group.
		/// sFam_RelatedEntityTypes, a few fields below, lacks the leading E and falls outside it.
		/// </summary>
		public static string sFam_ERelatedOpportunities = "ERelatedOpportunities";
		public static string sFam_ERelatedPersons= "ERelatedPersons";
		public static string sFam_ERelatedCases = "ERelatedCases"; 
		public static string sFam_ERelatedCommunications = "ERelatedCommunications";
		public static string sFam_EUserContacts = "EUserContacts";
		public static string sFam_RelatedEntityTypes = "RelatedEntityTypes";

		public static string sCap_SelectNew = "SelectNew";
		public static string sFam_ESearchCommunication = "ESearchComm";
		/// <summary>
		/// The value ends with an underscore, so any text joined to its end stays behind that
		/// separator: appending "Company" gives "NewRelated_Company". Trimming the trailing
		/// underscore would change every value built from it.
		/// </summary>
		public static string sCap_NewRelatedEntity = "NewRelated_";
		public static string sFam_EPerson = "EPerson";
		public static string sFam_EUser = "EUser";
		public static string sFam_EEmail = "EEmail";
		public static string sFam_EPhone = "EPhone";
		public static string sFam_EAddress = "EAddress";
		public static string sFam_Enote = "ENote";
		public static string sFam_ETeam = "ETeam";
		public static string sFam_ELibrary = "ELibrary";
		public static string sFam_ETargetList = "ETargetList";
		public static string sFam_EVisitor = "EVisitor";
		public static string sFam_EVisitorProfile = "EVisitorProfile";
		/// <summary>
		/// The field name and value share nothing past the E: the value is "ECustom_Captions",
		/// mixed case and with an underscore, so searching stored values for the word Translation
		/// will not find it.
		/// </summary>
		public static string sFam_eTranslation = "ECustom_Captions";
		public static string sFam_EArticle = "EArticle";
		public static string sFam_EFieldMappings = "EFieldMappings";
		/// <summary>
		/// Unlike most entity families, this value has no leading E and holds plain "Workflow", the
		/// same text as sCap_WorkFlowRules; sFam_EWorkflowState likewise holds "WorkflowState",
		/// shared with sCap_TabWorkflowState, while sFam_EWorkflowRule and sFam_EWorkflowAction
		/// keep the E.
		/// </summary>
		public static string sFam_EWorkflow = "Workflow";
		public static string sFam_EWorkflowRule = "EWorkflowRule";
		public static string sFam_EWorkflowAction = "EWorkflowAction";
		public static string sFam_EWorkflowState = "WorkflowState";
        public static string sFam_ETasks = "ETasks";
		
		public static string sCap_Start = "Start";
		
		/// <summary>
		/// Holds "Name", identical to sCap_Name; sCap_LeadEntityName below holds "LeadName"
		/// instead.
		/// </summary>
		public static string sCap_EntityName = "Name";
		/// <summary>
		/// Record counts are split across separate values, "NoRecordsFound", "RecordsFound" and
		/// "RecordFound", plus two Pre variants in plural and singular. Each wording is its own
		/// entry, so changing the plural text leaves the singular one as it was.
		/// </summary>
		public static string sCap_NoRecordsFound = "NoRecordsFound";
		public static string sCap_RecordsFound = "RecordsFound";
		public static string sCap_RecordFound = "RecordFound";
		public static string sCap_PreRecordsFound = "PreRecordsFound";
		public static string sCap_PreRecordFound = "PreRecordFound";
		public static string sCap_LastRecord = "LastRecord";
		public static string sCap_FirstRecord = "FirstRecord";
        /// <summary>
        /// This value is three words with spaces, while sCap_ButtonExcludePrevious holds the
        /// run-together "ExcludePrevious"; they never compare equal, so editing one leaves the
        /// other unchanged.
        /// </summary>
        public static string sCap_ExcludePrevious = "Exclude Previous Recipients";
        public static string sCap_LeadEntityName = "LeadName";
		
		public static string sFam_Tables = "Tables";
		public static string sFam_FindHead = "FindHead";
		/// <summary>
		/// Every value in the find group equals a value held elsewhere: "Company" matches
		/// sCap_TabCompany and sCap_Company, "Opportunity" matches sCap_ButtonOpportunity and
		/// sCap_Opportunity, "Case" matches sCap_ButtonCase and sCap_Case, and "Lead", "Person" and
		/// "Communication" have twins too. Only the field name says which use is meant.
		/// </summary>
		public static string sCap_FindCompany = "Company";
		public static string sCap_FindPerson = "Person";
		public static string sCap_FindOpportunity = "Opportunity";
        public static string sCap_FindLead = "Lead";
		public static string sCap_FindCase = "Case";
		public static string sCap_FindCommunication = "Communication";
		/// <summary>
		/// The two View values include a space ("View Opportunity", "View Lead"), unlike the
		/// run-together find values above them.
		/// </summary>
		public static string sCap_ViewOpportunity = "View Opportunity";
        public static string sCap_ViewLead = "View Lead";
		
		public static string sFam_NewHead = "NewHead";
		/// <summary>
		/// These two values are whole phrases with spaces, while sCap_AddComment and
		/// sCap_ReAllocate in the same group are single run-together words.
		/// </summary>
		public static string sCap_AddCompany = "Add or Find this Company";
		public static string sCap_AddPerson = "Add or Find this Person";
		public static string sCap_AddComment = "AddComment";
		public static string sCap_ReAllocate = "ReAllocate";

		public static string sFam_TargetList = "TargetList";
		public static string sCap_Lists = "Lists";
		/// <summary>
		/// The value "WhereToStoreDD" shares almost no wording with the field name; neither TL nor
		/// PositionTitle appears in the stored text.
		/// </summary>
		public static string sCap_TLDDPositionTitle = "WhereToStoreDD";
		
		public static string sCap_NoCategorySelected = "NoCategorySelected";

		public static string sFam_ReportCategory = "ReportCategory";
		public static string sFam_ReportList = "ReportList";
		public static string sCap_Reports = "Reports";
		public static string sCap_SelRepCategory = "SelRepCategory";
		
		public static string sFam_ReportErrors = "ReportErrors";

		/// <summary>
		/// Every value from sCap_NoDetailBand through sCap_OutputFormatInvalid equals its field
		/// name with sCap_ removed; sCap_NoInheritedInReport, last in the group, breaks the pattern
		/// by holding "CannotAddInheritedField".
		/// </summary>
		public static string sCap_NoDetailBand = "NoDetailBand";
		public static string sCap_InvalidIndex = "InvalidIndex";
		public static string sCap_DetailOnly = "DetailOnly";
		public static string sCap_GroupFooterOnly = "GroupFooterOnly";
		public static string sCap_GroupHeaderOnly = "GroupHeaderOnly";
		public static string sCap_HeaderFooterOnly = "HeaderFooterOnly";
		public static string sCap_SummaryOnly = "SummaryOnly";
		public static string sCap_TitleOnly = "TitleOnly";
		public static string sCap_DetailGroupOnly = "DetailGroupOnly";
		public static string sCap_GroupByFieldMissing = "GroupByFieldMissing";
		public static string sCap_JumpIdentifierMissing = "JumpIdentifierMissing";
		public static string sCap_DataFieldMissing = "DataFieldMissing";
		public static string sCap_MasterLinkFieldMissing = "MasterLinkFieldMissing";
		public static string sCap_DetailLinkFieldMissing = "DetailLinkFieldMissing";
		public static string sCap_ViewNameMissing = "ViewNameMissing";
		public static string sCap_CentrePageDataInvalid = "CentrePageDataInvalid";
		public static string sCap_JumpDestinationInvalid = "JumpDestinationInvalid";
		public static string sCap_LeftPageDataInvalid = "LeftPageDataInvalid";
		public static string sCap_RightPageDataInvalid = "RightPageDataInvalid";
		public static string sCap_AlignmentInvalid = "AlignmentInvalid";
		public static string sCap_TotalsTypeInvalid = "TotalsTypeInvalid";
		public static string sCap_NoChartFields = "NoChartFields";
		public static string sCap_ChartStyleMissing = "ChartStyleMissing";
		public static string sCap_BottomFieldNameMissing = "BottomFieldNameMissing";
		public static string sCap_LeftFieldNameMissing = "LeftFieldNameMissing";
		public static string sCap_LeftFieldResult = "LeftFieldResult";
		public static string sCap_BarStyleNotAllowed = "BarStyleNotAllowed";
		public static string sCap_BarStyleInvalid = "BarStyleInvalid";
		public static string sCap_BottomDateFunctionInvalid = "BottomDateFunctionInvalid";
		public static string sCap_LeftFunctionInvalid = "LeftFunctionInvalid";
		public static string sCap_LegendAlignmentInvalid = "LegendAlignmentInvalid";
		public static string sCap_MarksStyleInvalid = "MarksStyleInvalid";
		public static string sCap_ChartStyleInvalid = "ChartStyleInvalid";
		public static string sCap_GeneralError = "GeneralError";
		public static string sCap_ReportTooBig = "ReportTooBig";
		public static string sCap_ReportTimeOut = "ReportTimeOut";
		public static string sCap_ReportLoggedOut = "ReportLoggedOut";
		public static string sCap_CrossTabCantCurrency = "CrossTabCantCurrency";
		public static string sCap_NoReportResults = "NoReportResults";
		public static string sCap_OutputFormatInvalid = "OutputFormatInvalid";
		public static string sCap_NoInheritedInReport = "CannotAddInheritedField";

		public static string sCap_IncludeSubTerr = "IncludeSubTerr";
		public static string sCap_LegendVisible = "LegendVisible";
		public static string sCap_LegendAlignment = "LegendAlignment";
		/// <summary>
		/// The family value is plural ("LegendAlignments") and the caption above is singular
		/// ("LegendAlignment"); they differ by one trailing s, so an ordinal comparison or
		/// dictionary lookup treats them as different entries.
		/// </summary>
		public static string sFam_LegendAlignments = "LegendAlignments";
		public static string sCap_DisplayOptions = "DisplayOptions";
		public static string sCap_DisplayOnScreen = "DisplayOnScreen";
		/// <summary>
		/// The three export choices and sCap_DisplayOnScreen each hold their own field name after
		/// sCap_, giving four distinct display values next to sCap_DisplayOptions.
		/// </summary>
		public static string sCap_ExportToExcel = "ExportToExcel";
		public static string sCap_ExportToCSV = "ExportToCSV";
		public static string sCap_ExportToAdobe = "ExportToAdobe";
		public static string sFam_PageSize = "PageSize";
		public static string sFam_Orientation = "Orientation";
		public static string sCap_Portrait = "Portrait";
		public static string sCap_Landscape = "Landscape";
		public static string sCap_OrientationInvalid = "OrientationInvalid";
		public static string sCap_PrintOptions = "PrintOptions";
		
		public static string sCap_SummaryReportBrowser = "SummaryReportBrowser";
		public static string sFam_SummaryReportCategory = "SummaryReportCategory";
		public static string sCap_ExecuteSummaryReport = "ExecuteSummaryReport";
		/// <summary>
		/// The four summary values for company, person, case and opportunity each end in "Summary"
		/// and are distinct; there is no lead entry in this set.
		/// </summary>
		public static string sCap_CompanySummary = "CompanySummary";
		public static string sCap_PersonSummary = "PersonSummary";
		public static string sCap_CaseSummary = "CaseSummary";
		public static string sCap_OpportunitySummary = "OpportunitySummary";

		public static string sCap_ChartAvailable = "ChartAvailable";
		public static string sCap_FavouriteReport = "FavouriteReport";	
		public static string sCap_MyFavouriteReports = "MyFavouriteReports";

		public static string sCap_SavedSearchSummary = "SavedSearchSummary";
		public static string sCap_SavedSearch = "SavedSearch";
		public static string sCap_FullReport = "FullReport";
		public static string sCap_FieldNotExist = "FieldNotExist";
		public static string sCap_ViewNotExist = "ViewNotExist";
	
		public static string sCap_ErrorDupTerritory = "ErrorDupTerritory";
		public static string sCap_ErrorSelTerritory = "ErrorSelTerritory";
		public static string sCap_ErrorProfileExists = "ErrorProfileExists";

		public static string sCap_SelectColumn = "SelectColumn";
		public static string sCap_SelectField = "SelectField";
		public static string sCap_SelectEntity = "SelectEntity";
		public static string sCap_FileName = "FileName";
		public static string sCap_ReportDetails = "ReportDetails";
		public static string sCap_CrossTab = "CrossTab";
		public static string sCap_PrintFirstPage = "PrintFirstPage";
		public static string sCap_PrintLastPage = "PrintLastPage";
		public static string sCap_PrintNewPage = "PrintNewPage";
		/// <summary>
		/// The field name drops the Report part that the value carries ("ReportShowSummary"),
		/// unlike its neighbours from sCap_SelectColumn to sCap_PrintNewPage, whose values match
		/// their names after sCap_.
		/// </summary>
		public static string sCap_ShowSummary = "ReportShowSummary";
		
		public static string sCap_Description = "Description";
		public static string sCap_ReportLayouts = "ReportLayouts";
		public static string sCap_ChartLeftField = "ChartLeftField";
		public static string sCap_ChartBottomField = "ChartBottomField";
		public static string sCap_ChartLeftCaption = "ChartLeftCaption";
		public static string sCap_ChartBottomCaption = "ChartBottomCaption";
		public static string sCap_ChartOptions = "ChartOptions";
		/// <summary>
		/// sCap_BottomFunction and sCap_LeftFunction hold "ChartBottomFunction" and
		/// "ChartLeftFunction", adding the Chart prefix their names lack; sFam_ChartLeftFunc,
		/// declared later, holds the shorter "ChartLeftFunc", so the caption and family never
		/// match.
		/// </summary>
		public static string sCap_BottomFunction = "ChartBottomFunction";
		public static string sCap_LeftFunction = "ChartLeftFunction";
		
		public static string sCap_ConfirmNewTask = "ConfirmNewTask";
		
		public static string sCap_NeedSearchRecords = "NeedSearchRecords";
		
		public static string sFam_Button = "Button";
		public static string sCap_ButtonSearch = "Search";
		/// <summary>
		/// The value carries a %s marker. String.Format acts only on brace placeholders such as {0}
		/// and leaves %s as written, so filling it takes plain replacement: Replace("%s",
		/// "Company") gives "SearchCompany".
		/// </summary>
		public static string sCap_ButtonSearchFormat = "Search%s";
		public static string sCap_ButtonSearchAgain = "Search Again";
		public static string sCap_ButtonSave = "Save";
		public static string sCap_ButtonEdit = "Edit";
		public static string sCap_ButtonCancel = "Cancel";
		public static string sCap_ButtonNew = "New";
		/// <summary>
		/// The value contains spaces and an ampersand, unlike sCap_ButtonSaveandUpdate and the
		/// later sCap_SaveAndNew ("SaveAndNew"). Written into HTML or XML, the &amp; must be
		/// escaped as &amp;amp; for the markup to stay valid.
		/// </summary>
		public static string sCap_ButtonSaveandNew = "Save & New";
		public static string sCap_ButtonBackToList = "BackToList";
		/// <summary>
		/// sCap_NewCase, sCap_NewOpportunity and sCap_NewSolution share their values with
		/// sCap_TabNewCase, sCap_TabNewOpportunity and sCap_TabNewSolution;
		/// sCap_ButtonNewOpportunity holds a different text, "Convert to Opportunity".
		/// </summary>
		public static string sCap_NewCase = "NewCase";
		public static string sCap_NewOpportunity = "NewOpportunity";
		public static string sCap_NewForecast = "NewForecast";
		public static string sCap_NewPerson = "NewPerson";
		public static string sCap_NewPersonInfo = "NewPersonInfo";
		public static string sCap_NewNote = "NewNote";
		public static string sCap_NewAddress = "NewAddress";
		public static string sCap_NewUser = "NewUser";
		public static string sCap_NewLead = "NewLead";
		public static string sCap_NewSolution = "NewSolution";
		public static string sCap_ButtonNewMobileDevice = "NewMobileDevice";
		public static string sCap_ButtonDelete = "Delete";
		public static string sCap_ButtonDeleteSelected = "DeleteSelected";
		public static string sCap_ButtonConfirmDelete = "ConfirmDelete";
		public static string sCap_ButtonHelp = "Help";
		/// <summary>
		/// Holds "Continue", the same text as sCap_Continue near the end of the class; likewise
		/// sCap_ButtonRun shares "Run" with sCap_Run, and sCap_ButtonAdd shares "Add" with
		/// sCap_Add.
		/// </summary>
		public static string sCap_ButtonContinue = "Continue";
		public static string sCap_ButtonFilter = "Filter";
		public static string sCap_ButtonRun = "Run";
		public static string sCap_ButtonGo = "Go";
	public static string sCap_ButtonTask = "Task";
		/// <summary>
		/// sCap_ButtonProgress, sCap_ButtonCalendar and sCap_ButtonList hold "Progress", "Calendar"
		/// and "List", each shared with at least one other field: sCap_Progress; sCap_CalendarTab
		/// and sCap_calendar; sCap_List.
		/// </summary>
		public static string sCap_ButtonProgress = "Progress";
		public static string sCap_ButtonCalendar = "Calendar";
		public static string sCap_ButtonList = "List";
		public static string sCap_ButtonUpdate = "Update";
		public static string sCap_ButtonSaveandUpdate = "SaveandUpdate";
		public static string sCap_ButtonAdd = "Add";
		public static string sCap_ButtonAddAll = "AddAll";
		/// <summary>
		/// sCap_ButtonClear shares "Clear" with sCap_Clear, and sCap_ButtonClearAll shares
		/// "ClearAll" with sCap_DashboardClearAll.
		/// </summary>
		public static string sCap_ButtonClear = "Clear";
		public static string sCap_ButtonClearAll = "ClearAll";
		public static string sCap_ButtonGetDefaults = "GetDefaults";
		public static string sCap_ButtonAdvanced = "Advanced";
		/// <summary>
		/// The value keeps the shortened "Usr" from the field name, so it never equals the
		/// "Advanced" held by both sCap_ButtonAdvanced and sCap_Advanced.
		/// </summary>
		public static string sCap_ButtonUsrAdvanced = "UsrAdvanced";
		public static string sCap_ButtonCase = "Case";
		public static string sCap_ButtonAppointment = "Appointment";
		public static string sCap_ButtonOpportunity = "Opportunity";
		/// <summary>
		/// This value has a space ("As Appointment"), unlike sCap_ButtonAppointment just above it,
		/// which holds the single word "Appointment".
		/// </summary>
		public static string sCap_ButtonAsAppointment = "As Appointment";
		public static string sCap_ButtonNewLibraryItemUpload = "LibraryItemUpload";
		public static string sCap_ButtonNewLibraryItemAttach = "LibraryItemAttach";
		public static string sCap_ButtonSchedule = "Schedule";
		public static string sCap_ButtonInvite = "Invite";
		public static string sCap_ButtonViewAtt = "ViewAttachment";
		public static string sCap_ButtonEditAtt = "EditAttachment";
		public static string sCap_ButtonNewDocument = "NewDocument";
		public static string sCap_ButtonViewList = "ViewList";
		public static string sCap_ButtonExcludePrevious = "ExcludePrevious";
		public static string sCap_ButtonIncludeAll = "IncludeAll";
		public static string sCap_ButtonViewOriginalList = "ViewOriginalList";
		public static string sCap_ButtonSendQuote = "SendQuote";
		public static string sCap_ButtonSendOrder = "SendOrder";
		/// <summary>
		/// The value "DocumentDrop" lacks the DragnDrop wording of the field name, while the
		/// tooltip value next to it spells "DocumentDragDropToolTip"; the pair share only the
		/// "Document" start.
		/// </summary>
		public static string sCap_ButtonDragnDrop = "DocumentDrop";
		public static string sCap_ButtonDragnDropToolTip = "DocumentDragDropToolTip";
		/// <summary>
		/// A phrase with spaces among one-word button values; its lower-case "immediately" and
		/// capital "SMS" must be kept exactly for an ordinal match.
		/// </summary>
		public static string sCap_ButtonSMSMsg = "SMS Message immediately";
		public static string sCap_ButtonGraphics = "Graphics";
		public static string sCap_ButtonWFlowList = "WorkFlowList";
		public static string sCap_ButtonCreateAspPage = "CreateASPPage";
		/// <summary>
		/// Lower case "selectall" here, while sCap_SelectAll later holds "SelectAll". An ordinal
		/// comparison treats them as different values; StringComparison.OrdinalIgnoreCase treats
		/// them as the same.
		/// </summary>
		public static string sCap_ButtonSelectAll = "selectall";
		public static string sCap_ButtonGetAnother = "GetAnother";
		public static string sCap_ButtonGetFirst = "GetFirst";
		/// <summary>
		/// Capital U in "HangUp"; sCap_Hangup among the call-control fields holds "Hangup". The two
		/// match only under a case-insensitive comparison.
		/// </summary>
		public static string sCap_ButtonHangUp = "HangUp";
		public static string sCap_ButtonGotThrough = "GotThrough";
		public static string sCap_ButtonExclude = "Exclude";
		public static string sCap_ButtonInclude = "Include";
		public static string sCap_ButtonCallBack = "CallBack";
		/// <summary>
		/// This value and the next two, "changepassword" and "aboutcrm", are entirely lower case,
		/// and sCap_ButtonResetPassword's value speaks of changing rather than resetting, so the
		/// field name is no guide to the stored text.
		/// </summary>
		public static string sCap_ButtonShowLog = "showlog";

		public static string sCap_ButtonResetPassword = "changepassword";
	
		public static string sCap_ButtonAboutCRM = "aboutcrm";
	
		/// <summary>
		/// The value is the phrase "Convert to Opportunity", not the "NewOpportunity" held by
		/// sCap_NewOpportunity and sCap_TabNewOpportunity; sCap_TabConvertLead later holds the
		/// longer "Convert Lead to Opportunity".
		/// </summary>
		public static string sCap_ButtonNewOpportunity = "Convert to Opportunity";
		public static string sCap_ButtonMap = "Mappings";
		public static string sCap_TabMapDetails = "Mapping Details";

		public static string sFam_Plugin = "Plugin";
		public static string sCap_SelectaFile = "SelectaFile";
		public static string sCap_PasteFromClipboard = "PasteFromClipboard";

		/// <summary>
		/// Most tab values are single words, and several equal other fields: "Team" is also in
		/// sCap_TabTeam and sCap_Teams, "People" in sCap_People, "Opportunities" in
		/// sCap_Opportunities, "Communications" in sCap_Communications and "Marketing" in
		/// sCap_Marketing.
		/// </summary>
		public static string sFam_TabNames = "TabNames";
		public static string sCap_SummaryTab = "Summary";
		public static string sCap_MarketingTab = "Marketing";
		public static string sCap_MarketingInfoTab = "MarketingInformation";
		/// <summary>
		/// The value contains a space ("Quick Look"), unlike the one-word tab values around it.
		/// </summary>
		public static string sCap_QuickLookTab = "Quick Look";
		public static string sCap_CommunicationsTab = "Communications";
		public static string sCap_PeopleTab = "People";
		public static string sCap_AddressesTab = "Addresses";
		/// <summary>
		/// The value "Phone/Email" contains a slash, while sCap_TabPhoneEmail holds "PhoneEmail"
		/// and sCap_TabCompanyPhoneEmail "CompanyPhoneEmail". Splitting text on "/", the value of
		/// sCap_DDPathDivider, would cut this one into "Phone" and "Email".
		/// </summary>
		public static string sCap_PhoneEmailTab = "Phone/Email";
		public static string sCap_CalendarTab = "Calendar";
		public static string sCap_NotesTab = "Notes";
		public static string sCap_OpportunitiesTab = "Opportunities";
		public static string sCap_OppItemTab = "OpportunityItems";
		public static string sCap_CasesTab = "Cases";
		public static string sCap_TeamTab = "Team";
		public static string sCap_LibraryTab = "Library";
		/// <summary>
		/// Lower case, unlike sCap_LibraryTab's "Library" just above; an ordinal comparison with
		/// "GlobalLibrary" fails.
		/// </summary>
		public static string sCap_GlobalLibrary = "globallibrary";
		public static string sCap_TabCompanyAddress = "CompanyAddress";
		public static string sCap_TabCompanyPhone = "CompanyPhone";
		public static string sCap_TabCompanyEmail = "CompanyEmail";
		public static string sCap_TabCompanyPhoneEmail = "CompanyPhoneEmail";
		public static string sCap_TabNewScreen = "NewScreenDef";
		/// <summary>
		/// Screen and list definition values abbreviate differently from their names:
		/// sCap_TabMaintainScreen holds "MaintScreenDef", sCap_TabMaintainList "MaintListDef", and
		/// sCap_TabListEntity "TableOrViewName". sCap_NewTab holds "NewTabDef", the same text as
		/// sCap_TabNewTab declared near the end.
		/// </summary>
		public static string sCap_TabMaintainScreen = "MaintScreenDef";
		public static string sCap_TabScreenName = "ScreenName";
		public static string sCap_TabNewList = "NewListDef";
		public static string sCap_TabMaintainList = "MaintListDef";
		public static string sCap_TabListName = "ListName";
		public static string sCap_NewTab = "NewTabDef";
		public static string sCap_TabListEntity = "TableOrViewName";
		public static string sCap_TabScreenCaption = "ScreenCaption";
		/// <summary>
		/// These two hold "NameRemoval" and "NameReplace", while the upload fields
		/// sCap_TabCompanyNameRemove and sCap_TabCompanyNameReplace hold "RemoveStr" and
		/// "ReplaceStr", so near-identical names point at different values.
		/// </summary>
		public static string sCap_NewCompanyNameRemoval = "NameRemoval";
		public static string sCap_NewCompanyNameReplace = "NameReplace";
		public static string sCap_StringCaption = "NameCaption";
		public static string sCap_NewCompanyError = "NewCompanyError";
		public static string sCap_CleanNameDD = "CleanNameDD";
		public static string sCap_TransferError = "TransferError";

		public static string sCap_ExcludeReason = "ExcludeReason";

		/// <summary>
		/// Singular "Select Product" here, while sCap_SelectProducts later holds "Select Products";
		/// the two differ by one trailing letter and are separate entries.
		/// </summary>
		public static string sCap_SelectProduct = "Select Product";
		public static string sCap_TabProduct = "Product";
		
		/// <summary>
		/// Holds "UserPrefs", the same text as sCap_UserPrefs in the main-menu group; the session,
		/// date-time, number and notify tabs extend it with a suffix, for example
		/// "UserPrefsSession".
		/// </summary>
		public static string sCap_TabUserPrefs = "UserPrefs";
		public static string sCap_TabUserPrefsSession = "UserPrefsSession";
		public static string sCap_TabUserPrefsDateTime = "UserPrefsDateTime";
		public static string sCap_TabUserPrefsNumber = "UserPrefsNumber";
		public static string sCap_TabUserPrefsNotify = "UserPrefsNotify";
		
		public static string sCap_TabProductDetails = "ProductDetails";

		/// <summary>
		/// The target-list steps hold "Step1" to "Step4" with a capital S, while sCap_TLNewStep1 to
		/// sCap_TLNewStep4 near the end hold lower-case "newstep1" to "newstep4"; the digit is the
		/// step number in both sets, and the sets share no value.
		/// </summary>
		public static string sCap_TLStep1 = "Step1";
		public static string sCap_TLStep2 = "Step2";
		public static string sCap_TLStep3 = "Step3";
		public static string sCap_TLStep4 = "Step4";
		public static string sCap_ListDetails = "ListDetails";

		/// <summary>
		/// A two-word value with a space, among single-word neighbours such as "MyDevices".
		/// </summary>
		public static string sCap_ChannelQueues = "Channel Queues";
		public static string sCap_MyDevices = "MyDevices";
	
		public static string sCap_CheckAll = "CheckAll";
		public static string sCap_RulesAdmin = "RulesAdmin";
		
		public static string sCap_Rules = "Rules";
		public static string sCap_Rulesbtn = "Rulesbtn";
		public static string sCap_NoRulesDefined = "NoRulesDefined";
	
		/// <summary>
		/// This key embeds the same text as sCap_valbeRen and continues with more characters.
		/// Renaming one does not rename the other.
		/// </summary>
		public static string sCap_MobileSetupFor = "valbeRenMobileSetupFor";

		/// <summary>
		/// Although the field name begins with sCap_valbeRen, the value is the plain phrase "My
		/// Mobile" and holds none of that text, unlike sCap_MobileSetupFor above.
		/// </summary>
		public static string sCap_valbeRenMobile = "My Mobile";

		/// <summary>
		/// Holds "Device", the same text as sCap_TabDevice; sCap_Devices holds the plural "Devices"
		/// and sFam_Devices the unrelated "DeviceNames".
		/// </summary>
		public static string sCap_Device = "Device";
		public static string sCap_Published = "Published";

		/// <summary>
		/// The name spells Ecf and the value "ErrorNoECF" uses capitals; a case-sensitive search
		/// for the name's spelling misses the value.
		/// </summary>
		public static string sCap_ErrorNoEcf = "ErrorNoECF";
		public static string sCap_ErrorArchive = "ErrorArchive";
		public static string sCap_ButtonInstall = "Install";
		public static string sCap_ButtonUploadComponent = "UploadComponent";
		public static string sCap_ButtonPreviewScript = "PreviewScript";
		public static string sCap_ButtonSetToCurrent = "SetToCurrent";
		public static string sCap_ButtonStartRecording = "StartRecording";
		public static string sCap_ButtonStopRecording = "StopRecording";
		public static string sCap_ButtonScript = "Script";
		public static string sCap_ScriptPreview = "ScriptPreview";
		public static string sCap_UnknownCreatedDate = "UnknownCreatedDate";
		public static string sCap_ScriptResults = "ScriptResults";
		/// <summary>
		/// The component and script progress values from sCap_UnknownCreatedDate to
		/// sCap_TableExists each equal their field names after sCap_, so they can be found from
		/// either side.
		/// </summary>
		public static string sCap_ComponentInstalled = "ComponentInstalled";
		public static string sCap_InstallingComponent = "InstallingComponent";
		public static string sCap_RunningScript = "RunningScript";
		public static string sCap_RefreshingViews = "RefreshingViews";
		public static string sCap_RefreshingMetadata = "RefreshingMetadata";
		public static string sCap_TableExists = "TableExists";
		/// <summary>
		/// sCap_ErrorCheckSyntax holds "CheckSyntax" without the Error prefix, and sCap_SystemError
		/// below holds "UnexpectedEvent", wording unrelated to its name.
		/// </summary>
		public static string sCap_ErrorCheckSyntax = "CheckSyntax";
		public static string sCap_ErrNoSpaceInCaption = "NoSpaceInCaption";
		public static string sCap_ErrNoSpaceInTableName = "NoSpaceInTableName";
		public static string sCap_InvalidScript = "InvalidScript";
		public static string sCap_SystemError = "UnexpectedEvent";
	
		/// <summary>
		/// sCap_ErrorInEscalation reverses its name into "EscalationError"; sCap_contactAdmin, with
		/// a lower-case c in the name, holds "ContactAdmin" with a capital.
		/// </summary>
		public static string sCap_ErrorInEscalation = "EscalationError";
		public static string sCap_contactAdmin = "ContactAdmin";
		
		/// <summary>
		/// Holds "Search", the same text as sCap_ButtonSearch and sCap_Search; the tab values that
		/// follow repeat "Company", "Person", "Phone", "Email" and "Team" from other groups.
		/// </summary>
		public static string sCap_TabSearch = "Search";
		public static string sCap_TabCompany = "Company";
		public static string sCap_TabAddress = "Address";
		public static string sCap_TabPhone = "Phone";
		public static string sCap_TabPersonalPhone = "PersonalPhone";
		public static string sCap_TabPerson = "Person";
		public static string sCap_TabPhoneEmail = "PhoneEmail";
		public static string sCap_TabEmail = "Email";
		public static string sCap_TabTeam = "Team";
		public static string sCap_TabTeamMember = "TeamMember";
		public static string sCap_TabDetails = "Details";
		public static string sCap_TabStatus = "Status";
		public static string sCap_TabNote = "Note";
		public static string sCap_TabNewComm = "NewComm";
		public static string sCap_TabChangeComm = "ChangeComm";
		public static string sCap_TabNewCase = "NewCase";
		public static string sCap_TabChangeCase = "ChangeCase";
		public static string sCap_TabChangeSolutions = "ChangeSolutions";
		public static string sCap_TabProgressCase = "ProgressCase";
		public static string sCap_TabNewOpportunity = "NewOpportunity";

		//LeadString BEGIN
		public static string sCap_TabNewLead = "New Lead";
		/// <summary>
		/// The lead tab values are phrases with spaces ("Lead Details", "Lead Status"), while
		/// sCap_TabLeadCommunication, declared much later, holds the run-together "LeadDetails";
		/// those two never compare equal despite the shared words.
		/// </summary>
		public static string sCap_TabLeadDetails = "Lead Details";
		public static string sCap_TabLeadStatus = "Lead Status";
		public static string sCap_TabLeadCompany = "Lead Company Details";
		public static string sCap_TabLeadPerson = "Lead Contact Details";
		public static string sCap_TabLeadAddress = "Lead Address Details";
		/// <summary>
		/// Breaks the spaced style of the lead tabs with "ProgressLead", matching
		/// sCap_TabProgressCase's "ProgressCase" and sCap_TabProgressOpportunity's
		/// "ProgressOpportunity".
		/// </summary>
		public static string sCap_TabProgressLead = "ProgressLead";
		public static string sCap_TabCustomLead = "Extra Lead Details";
		public static string sCap_TabSavedSearch = "TabSavedSearch";
		public static string sCap_TabNewUserDevice = "New User Device";
		public static string sCap_TabUserDevices = "User Devices";
		public static string sCap_UserDeviceDetails = "Device Details";
		public static string sCap_TabUserDevicesArticles = "Articles";
		public static string sCap_ArticleList = "ArticleList";
		public static string sCap_LeadDataUpLoad = "Data Upload";
		/// <summary>
		/// This value ends with a space then a colon and spells "UpLoad" with a capital L, while
		/// sCap_LeadDataUpLoad just above holds "Data Upload" with a lower-case l. Text appended
		/// directly follows the colon with no gap: adding "Admin" gives "Created by Data UpLoad
		/// :Admin".
		/// </summary>
		public static string sCap_FromDataUpLoad = "Created by Data UpLoad :";
		public static string sCap_TabOutBoundPerson = "OutBoundPerson";
		/// <summary>
		/// sCap_PossibleMatch holds "PossibleCompanyMatch" in full, while sCap_PossPersonMatch
		/// below abbreviates to "PossPersonMatch", so the company and person match values are not
		/// built on one pattern.
		/// </summary>
		public static string sCap_PossibleMatch = "PossibleCompanyMatch";
		public static string sCap_CompanyMatch = "LeadMatchedToCompany";
		public static string sCap_PersonMatch = "ContactIsMatchedTo";
		/// <summary>
		/// The button value "Company Check" has none of the Find wording of its name;
		/// sCap_FindCompany holds plain "Company".
		/// </summary>
		public static string sCap_ButtonFindCompany = "Company Check";
		public static string sCap_CompanyMatched = "CompanyMatch";
		public static string sCap_PersonMatched = "PersonMatch";
		public static string sCap_PossPersonMatch = "PossPersonMatch";

		//Leadstring END

		public static string sCap_SLA = "SLA";
		public static string sCap_Timings = "Timings";
		public static string sCap_TabSLADetails = "SLADetails";
		public static string sCap_TabSLATimes = "SLATimes";
		public static string sCap_TabNewSLA = "NewSLA";
		/// <summary>
		/// These three values are lower case with an underscore after a short prefix
		/// ("sls_severity", "sls_closein", "saa_action"), and the third prefix differs from the
		/// first two; an exact match must keep each prefix as written.
		/// </summary>
		public static string sCap_SLASeverity = "sls_severity";
		public static string sCap_SLACloseIN = "sls_closein";
		public static string sCap_SLAAction = "saa_action";
		
		public static string sCap_TabChangeOpportunity = "ChangeOpportunity";
		public static string sCap_TabChangeLead = "ChangeLead";
		public static string sCap_TabProgressOpportunity = "ProgressOpportunity";
		public static string sCap_TabOpportunityTotal = "OpportunityTotal";
		public static string sCap_TabChangeVisitor = "ChangeVisitor";
		public static string sCap_TabConvertLead = "Convert Lead to Opportunity";
		/// <summary>
		/// The stage value ends with a space and a colon and holds no stage name;
		/// sCap_StatsTitleAll, the all-stages form, carries no colon.
		/// </summary>
		public static string sCap_StatsTitle = "Statistics for Stage :";
		public static string sCap_StatsTitleAll = "Statistics for All Stages";
		public static string sCap_InStage = "Items in Stage";
		public static string sCap_TotalLeads = "Leads in Total";
		public static string sCap_TotalCases = "Cases in Total";
 
		public static string sCap_TabEmailContent = "EmailContent";
		public static string sCap_TabCompanyPeople = "CompanyPeople";
		public static string sCap_TabChannel = "Channel";
		public static string sCap_TabChannelDetails = "ChannelDetails";
		public static string sCap_TabContact = "Contact";
		public static string sCap_TabUser = "User";

        /// <summary>
        /// sCap_TabExtraUser holds the phrase "Extra Details" while sCap_TabUserExtra, with the
        /// same words swapped in its name, holds "ExtraUserInfo"; the names are easy to confuse but
        /// the values differ completely.
        /// </summary>
        public static string sCap_TabExtraUser = "Extra Details";

		public static string sCap_TabSecurity = "Security";
		public static string sCap_TabUserDetails = "UserDetails"; 

		public static string sCap_TabTranslation = "Translation";
		public static string sCap_TabTranslationDetails = "TranslationDetails";

		public static string sCap_TabUserExtra = "ExtraUserInfo";
		public static string sCap_TabWebServiceParameters = "WebService";

       
		public static string sCap_TabFreeLock = "Free Lock";

		public static string sCap_TabWorkflowRule = "WorkflowRule";
		public static string sCap_TabWorkflowFieldActions = "RuleActions";

		public static string sFam_TableCaptions = "TableCaptions";
		public static string sCap_SelectReport = "SelectReport";
		public static string sCap_SelectFilter = "SelectFilter";
		public static string sCap_Run = "Run";
		
		public static string sFam_RepDateTimeModes = "DateTimeModes";
		
		/// <summary>
		/// The caption "Operators" differs from the family sFam_RepDateTimeOperators, which holds
		/// "DateTimeOperators"; sCap_RepDateTimeBetween holds "Between", the same text as
		/// sCap_AdvFindBetween.
		/// </summary>
		public static string sCap_RepDateTimeOperators = "Operators";
		public static string sCap_RepDateTimeBetween = "Between";
		public static string sCap_RepDateTimeIsEmpty = "IsEmpty";
		
		public static string sFam_RepCheckBoxModes = "CheckBoxModes";
		
		/// <summary>
		/// Three check-box filter values, each equal to its field name after sCap_RepCheckBox;
		/// "Either" is a third choice beside the two states.
		/// </summary>
		public static string sCap_RepCheckBoxChecked = "Checked";
		public static string sCap_RepCheckBoxNotChecked= "NotChecked";
		public static string sCap_RepCheckBoxEither = "Either";
		
		public static string sFam_RepDateTimeOperators = "DateTimeOperators";
		
		/// <summary>
		/// The first date-time operators repeat text from other groups: "Equals" is also held by
		/// sCap_RepNumericEquals and sCap_AdvFindEquals, and "GreaterThanEqual" and "LessThanEqual"
		/// by the numeric pair. "NotEqual" here differs from sCap_AdvFindNotEquals's "NotEquals" by
		/// a trailing s.
		/// </summary>
		public static string sCap_RepDateTimeEquals = "Equals";
		public static string sCap_RepDateTimeNotEqual = "NotEqual";
		public static string sCap_RepDateTimeGTEqual = "GreaterThanEqual";
		public static string sCap_RepDateTimeLTEqual = "LessThanEqual";
		/// <summary>
		/// The starting operators spell week, month and year in full in the value ("WeekStarting")
		/// while the field names shorten them to W, M and Y.
		/// </summary>
		public static string sCap_RepDateTimeWStarting = "WeekStarting";
		public static string sCap_RepDateTimeMStarting = "MonthStarting";
		public static string sCap_RepDateTimeYStarting = "YearStarting";
		public static string sCap_RepDateTimeRelative = "Relative";
		public static string sCap_RepDateTimeForAny = "ForAny";
		
		public static string sFam_RepDateTimePart = "DateTimePart";
		public static string sFam_RepDateTimeRelative = "DateTimeRelative";
		/// <summary>
		/// The weekday family holds "DayName", the same text as sFam_DayName declared before the
		/// Day1 to Day7 values, and the month family just below holds "Month", as does sFam_Month.
		/// </summary>
		public static string sFam_RepWeekDays = "DayName";
		public static string sFam_RepMonths = "Month";
		public static string sFam_RepDateTimeQuarters = "DateTimeQuarters";
		/// <summary>
		/// The family holds "DateTimeBiQuarters" while sCap_BiQuarter below holds plain
		/// "BiQuarter"; they share the word but never compare equal.
		/// </summary>
		public static string sFam_RepDateTimeBiQuarters = "DateTimeBiQuarters";
		public static string sCap_BiQuarter = "BiQuarter";
		
		public static string sFam_RepTextOperators = "TextOperators";
		
		/// <summary>
		/// Holds "Contains", the same text as sCap_Contains in the solution-search group;
		/// "NotContains" and "BeginsWith" appear nowhere else.
		/// </summary>
		public static string sCap_RepTextContains = "Contains";
		public static string sCap_RepTextNotContains = "NotContains";
		public static string sCap_RepTextBeginsWith = "BeginsWith";
		
		public static string sFam_RepNumericOperators = "NumericOperators";
		
		public static string sCap_RepNumericEquals = "Equals";
		public static string sCap_RepNumericGTEqual = "GreaterThanEqual";
		public static string sCap_RepNumericLTEqual = "LessThanEqual";
		
		public static string sFam_RepSelectOperators = "SelectOperators";
		
		/// <summary>
		/// The select operators carry a "Select" prefix in their values ("SelectEquals"), so unlike
		/// the date-time and numeric operators they never coincide with another group's "Equals".
		/// </summary>
		public static string sCap_RepSelectEquals = "SelectEquals";
		public static string sCap_RepSelectNotEquals = "SelectNotEquals";
		public static string sCap_RepSelectEmpty = "SelectEmpty";
		public static string sFam_ReportViews = "ReportViews";
		public static string sFam_ReportHeadFoot = "ReportHeadFoot";
		public static string sFam_ReportTotalsType = "ReportTotalsType";
		public static string sFam_ReportTotalsTypeCount = "ReportTotalsTypeCount";
		public static string sFam_ChartLeftFunc = "ChartLeftFunc";
		/// <summary>
		/// sFam_DateFunctions holds "ReportDateFunctions", adding a Report prefix its name lacks,
		/// while its neighbours from sFam_ReportViews to sFam_ChartLeftFunc hold their names after
		/// sFam_.
		/// </summary>
		public static string sFam_DateFunctions = "ReportDateFunctions";
		
		public static string sFam_WebPicker = "WebPicker";
		/// <summary>
		/// The picker values are phrases with spaces ("Select To Do Item", "Select Company"), while
		/// sCap_Company and sCap_Person between them are single words shared with the find and tab
		/// groups.
		/// </summary>
		public static string sCap_SelectToDoItem = "Select To Do Item";
		public static string sCap_Company = "Company";
		public static string sCap_Person = "Person";
		public static string sCap_Persons = "Persons";
		public static string sCap_SelectCompany = "Select Company";
		public static string sCap_SelectPerson = "Select Person";
		
		public static string sCap_CreateTaskFor = "CreateTaskFor";
		public static string sCap_ScheduleTaskFor = "ScheduleTaskFor";
		public static string sCap_ScheduleAppointmentFor = "ScheduleAppointmentFor";
		public static string sCap_OpportunityFor = "OpportunityFor";

        /// <summary>
        /// This value has a space ("Lead For") while its neighbours run together, as
        /// "OpportunityFor" and "CaseFor" show; sCap_For holds the bare "For".
        /// </summary>
        public static string sCap_LeadFor = "Lead For";

		public static string sCap_CaseFor = "CaseFor";
		public static string sCap_For = "For";
	
		public static string sCap_NewAppt = "NewAppointment";
		public static string sCap_QuickNewAppt = "QuickNewAppointment";
		
		public static string sCap_NoCaseOrOpp = "NoCaseOrOpportunity";
		public static string sCap_NoOpportunity = "NoOpportunity";
		public static string sCap_NoCase = "NoCase";
		public static string sCap_SearchCompany = "Search Company";
		public static string sCap_SearchPerson = "Search Person";
		public static string sCap_NewCompany = "New Company";
		public static string sCap_NewIndividual = "New Individual";
		/// <summary>
		/// Each of these four values begins and ends with a hyphen; trimming the hyphens would
		/// leave "No Company", "No Person", "New Person" and "FindAgain", the last being the only
		/// one with no space inside.
		/// </summary>
		public static string sCap_NoCompany = "-No Company-";
		public static string sCap_NoPerson = "-No Person-";
		public static string sCap_NewCompanyPerson = "-New Person-";
		public static string sCap_FindAgain = "-FindAgain-";
		public static string sCap_RelatingTo = "Relating to";
		public static string sCap_SearchFor = "Search For";
		public static string sCap_MultiplePeople = "MultiplePeople";
		
		/// <summary>
		/// Holds "Currency", shared with sCap_Currency; sFam_Currency near the security fields
		/// holds lower-case "currency" and sFam_ECurrency holds "ECurrency", so these four fields
		/// give three distinct spellings.
		/// </summary>
		public static string sCap_TabCurrency = "Currency";
		public static string sCap_BaseCurrency = "BaseCurrency";
		public static string sFam_CurrencySymbols = "CurrencySymbols";
		public static string sFam_CurrencyCodes = "CurrencyCodes";
		public static string sFam_ECurrency = "ECurrency";
		public static string sCap_QuoteCurrency = "QuoteCurrency";
		public static string sCap_ChangeBaseCurrency = "ChangeBaseCurrency";
		public static string sCap_DupeCurrency = "DupeCurrency";
		public static string sCap_ExchRatePositive = "ExchRatePositive";

		public static string sCap_EntryType = "EntryType";
        public static string sCap_ColumnName = "ColumnName";
		public static string sCap_MaxLength = "MaxLength";
		public static string sCap_EntryWidth = "EntryWidth";
		public static string sCap_SelectionHeight = "SelectionHeight";
        public static string sCap_LookupType = "LookupType";
        public static string sCap_LookupFamily = "LookupFamily";
		/// <summary>
		/// The value keeps the lower-case unit suffix "px" joined to the word ("LookupWidthpx"),
		/// which an exact match must reproduce.
		/// </summary>
		public static string sCap_LookupWidthpx = "LookupWidthpx";
		public static string sCap_SearchEntity = "SearchEntity";
		public static string sCap_EntryHeight = "EntryHeight";
		public static string sCap_Caption = "Caption";
		

		public static string sCap_LeadCompany = "LeadCompany";
		public static string sCap_LeadPerson  = "LeadPerson";

		public static string sFam_ActionText = "ActionText";
        /// <summary>
        /// sFam_Captions holds "Captions" and sFam_GenCaptions adds only a Gen prefix; a
        /// Contains("Captions") test also matches sFam_TableCaptions, sFam_RepCaptions and the
        /// coaching families.
        /// </summary>
        public static string sFam_Captions = "Captions";
        public static string sFam_GenCaptions = "GenCaptions";
		public static string sFam_UploadInfo = "UploadInfo";
		
		public static string sCap_GenInteractionDashBoard = "InteractionDashBoard";
		public static string sCap_GenType = "Type"; 
		/// <summary>
		/// The create values are phrases beginning "Create New" with spaces, unlike
		/// sCap_GenInteractionDashBoard's run-together "InteractionDashBoard" above them.
		/// </summary>
		public static string sCap_GenIndividualCreate = "Create New Individual";
		public static string sCap_GenCompanyCreate = "Create New Company";
		public static string sCap_GenPersonCreate = "Create New Person";
		public static string sCap_GenLeadCreate = "Create New Lead";
		public static string sCap_SelectEmailAddr = "Select Email Address";
		public static string sCap_Lock = "Lock";

		/// <summary>
		/// Holds "Dashboard", and sFam_Dashboard three fields down holds the same text, so a
		/// caption and a family share one value here.
		/// </summary>
		public static string sCap_Dashboard = "Dashboard";
		public static string sCap_GenSelectListAddress = "GenSelectListAddress";

		public static string sFam_Dashboard= "Dashboard";
		/// <summary>
		/// The value spells "NewdashboardName" with a lower-case d, while the other dashboard
		/// values capitalise the word; an ordinal comparison with "NewDashboardName" fails.
		/// </summary>
		public static string sCap_NewDashboardName = "NewdashboardName";
		public static string sCap_NewDashboard = "NewDashboard";
		public static string sCap_SelectDashboard = "SelectDashboard";
		public static string sCap_SetAsDefaultDashBoard = "SetAsDefaultDashBoard";
	
		/// <summary>
		/// Dashboard values mix the spellings "DashBoard" and "Dashboard", and field names do not
		/// show which: sCap_DashboardNoBlankName holds "DashBoardNoBlankName",
		/// sCap_NewDashBoardTemplate holds "NewDashboardTemplate", and sCap_DashBoardBrowseCategory
		/// holds "DashboardBrowseCategory". Case-sensitive lookups need each value's exact form.
		/// </summary>
		public static string sCap_BrowseDashBoardCategories = "BrowseDashBoardCategories";
		public static string sCap_DashBoardAdmin = "DashBoardAdmin";
		public static string sCap_DashBoardWideColumn = "DashBoardWideColumn";
		public static string sCap_DashBoardNarrowColumn = "DashBoardNarrowColumn";
		public static string sCap_DashboardNoBlankName = "DashBoardNoBlankName";
		public static string sCap_DashboardTemplates = "DashboardTemplates";
		public static string sCap_DashboardCategoryOther = "DashboardCategoryOther";
		public static string sCap_NewDashBoardTemplate = "NewDashboardTemplate";
		public static string sCap_UseDashBoardTemplate = "UseDashboardTemplate";
		public static string sCap_CompanyDashboard = "CompanyDashboard";
		public static string sCap_OnCompanyDashboard = "OnCompanyDashboard";
		public static string sCap_DashboardAllCategories = "DashboardAllCategories";
		public static string sCap_DashboardBlockCategory = "DashboardBlockCategory";
		public static string sCap_DashboardSelectedContent = "DashboardSelectedContent";
		public static string sCap_DashBoardBrowseCategory = "DashboardBrowseCategory";
		public static string sCap_DashboardItems = "DashboardItems";
		public static string sCap_DashboardDetails = "DashboardDetails";
		public static string sCap_DashboardFilter = "DashboardFilter";
		public static string sCap_ResetStandardDashboard = "ResetStandardDashboard";
		public static string sCap_DashboardReportCharts = "DashboardReportCharts";
		public static string sCap_DashboardNameExists = "DashboardNameExists";
		public static string sCap_DashboardTemplateNameExists = "DashboardTemplateNameExists";
		public static string sCap_Template = "Template";
		public static string sCap_CompanyDashboardTemplate = "CompanyDashboardTemplate";
		public static string sCap_DashboardTemplateChannelRestrict = "DashboardTemplateChannelRestrict";
		public static string sCap_DashboardTemplateBase = "DashboardTemplateBase";	
		public static string sCap_DashboardOf = "DashboardOf";
		public static string sCap_EditDashboardDetails = "EditDashboardDetails";
		public static string sCap_DashboardAvailableContent = "DashboardAvailableContent";
		public static string sCap_DashboardNoContentSelected = "DashboardNoContentSelected";
		/// <summary>
		/// The value "ClearAll" equals sCap_ButtonClearAll's, and sCap_DashboardAll below holds
		/// "All", the same as sCap_All.
		/// </summary>
		public static string sCap_DashboardClearAll = "ClearAll";
		public static string sCap_DashboardWide = "Wide";
		public static string sCap_DashboardNarrow = "Narrow";
		public static string sCap_DashboardAll = "All";
		public static string sCap_DashboardNarrowColumnPosition = "DashboardNarrowColumnPosition";
		public static string sCap_DashboardColumnLeft = "DashboardColumnLeft";
		public static string sCap_DashboardColumnRight = "DashboardColumnRight";
		public static string sCap_NewDashboardTemplateText = "NewDashboardTemplateText";
		public static string sCap_ChangeDashboardTemplateText = "ChangeDashboardTemplateText";
		public static string sCap_NewUserDashboardText = "NewUserDashboardText";
		public static string sCap_ResetDashboardTemplateText = "ResetDashboardTemplateText";
		public static string sCap_ConfirmDashboardDelete = "ConfirmDashboardDelete";
		public static string sCap_DashboardViewCalendar = "DashboardViewCalendar";
		public static string sCap_DashboardTodayDesc = "DashboardTodayDesc";
		public static string sCap_DashboardToday = "DashboardToday";
		public static string sCap_SetAsDefaultForChannel = "SetAsDefaultForChannel";
		public static string sCap_PDADashboard = "PDADashboard";
		public static string sCap_NoPDADash = "NoPDADash";
		
		/// <summary>
		/// The block controls hold bare words ("Minimize", "Maximize", "Remove") without the
		/// Dashboard part of their names; "Remove" is also the value of sCap_Remove.
		/// </summary>
		public static string sCap_DashboardMinimize = "Minimize";
		public static string sCap_DashboardMaximize = "Maximize";
		public static string sCap_DashboardRemoveBlock = "Remove";
		public static string sCap_DashboardCustomizeColumns = "DashboardCustomizeColumns";
		public static string sCap_DashboardBlockError = "DashboardBlockError";

		/// <summary>
		/// The colons make these values differ from sCap_TabNote's "Note" and sCap_ConfigUser's
		/// "User"; trimming a trailing colon would make each equal to its plain twin.
		/// </summary>
		public static string sCap_Note = "Note:";
		public static string sCap_User = "User:";
		
		public static string sCap_Country = "Country";
		public static string sCap_Area = "Area";
		public static string sCap_Number = "Number";

		/// <summary>
		/// A phrase with spaces ("Self Service Enabled"), distinct from sCap_SelfService's
		/// run-together "SelfService".
		/// </summary>
		public static string sCap_SelfServiceEnabled = "Self Service Enabled";

		public static string sCap_FieldType = "FieldType";
		public static string sCap_Size = "Size";
		public static string sCap_Default = "Default";
		public static string sCap_Required = "Required";
		public static string sCap_ReadOnly = "ReadOnly";
        public static string sCap_ScreenName = "ScreenName";


		/// <summary>
		/// This value and the two after it are phrases with spaces, and the third ends with a full
		/// stop ("Select the start time from the grid."); an exact match must include that final
		/// period.
		/// </summary>
		public static string sCap_NonCustomisableTabsDetected = "No customisable tab groups detected";
		public static string sCap_InlineTransMode = "Inline Translation Mode";
		public static string sCap_SelectStartTimeFromGrid = "Select the start time from the grid.";
		public static string sCap_Action = "Action";
		public static string sCap_Daily = "Daily";
		public static string sCap_Weekly = "Weekly";
		public static string sCap_Monthly = "Monthly";
		public static string sCap_Week = "Week";
		/// <summary>
		/// Lower-case "on", a two-letter fragment among capitalised single words.
		/// </summary>
		public static string sCap_On = "on";
		public static string sCap_EndTime = "EndTime";
		public static string sCap_OccursOnceAt = "OccursOnceAt";
		public static string sCap_StartingAt = "StartingAt";
		public static string sCap_EndingAt = "EndingAt";
		public static string sCap_OccursEvery = "OccursEvery";
		public static string sCap_StartDate = "StartDate";
		public static string sCap_EndDate = "EndDate";
		public static string sCap_StartDateMore  = "StartDateMore";
		public static string sFam_RecurError = "RecurError";
		public static string sCap_DailyInterval = "DailyInterval";
		public static string sCap_WeeklyInterval = "WeeklyInterval";
		public static string sCap_MonthlyInterval = "MonthlyInterval";
		public static string sCap_DayOfMonth = "DayOfMonth";
		public static string sCap_SubInterval = "SubInterval";
		public static string sCap_EndDateLess = "EndDateLess";
		public static string sCap_NoDateSelected = "NoDateSelected";
		public static string sCap_Every = "Every";
		public static string sCap_RecurDays = "RecurDays";
		public static string sCap_EveryWeekday = "EveryWeekday";
		public static string sCap_Day = "Day";
		public static string sCap_OfEvery = "OfEvery";
		public static string sCap_Months = "Months";
		public static string sCap_StartTime = "StartTime";
		public static string sCap_CommRecur = "CommRecur";
		public static string sCap_RecurPattern = "RecurPattern";
		public static string sCap_DailyPattern = "DailyPattern";
		public static string sCap_Duration = "Duration";
		public static string sCap_RecurEvery = "RecurEvery";
		public static string sCap_InvalidRecurStartDate = "InvalidRecurStartDate";
		public static string sCap_InvalidRecurEndDate = "InvalidRecurEndDate";
		public static string sCap_Progress = "Progress";
		public static string sCap_EditScreen = "Editscreen";
		public static string sCap_MergeCompanyWarnMessage = "MergeCompanyWarnMessage";
		/// <summary>
		/// Like sCap_ButtonSearchFormat this value ends in a %s marker; Replace("%s", "X") gives
		/// "MergeCompanyWarnMessageDetailX", while String.Format leaves the marker as written.
		/// </summary>
		public static string sCap_MergeCompanyWarnMessageDetail = "MergeCompanyWarnMessageDetail%s";
		public static string sCap_ReAssignWarnMessage = "ReAssignWarnMessage";
		
		public static string sCap_Name = "Name";
		/// <summary>
		/// Lower-case f in "Channelfor", unlike "OpportunityFor", "CaseFor" and "ScheduleTaskFor",
		/// which capitalise For.
		/// </summary>
		public static string sCap_ChannelFor = "Channelfor";
		public static string sCap_Clear = "Clear";
		public static string sCap_DemoExpiresIn = "Demoexpiresin";
		public static string sCap_Days = "Days";
	
		public static string sCap_Search = "Search";
		
		public static string sCap_Send = "Send";
	
		public static string sCap_Oppo_Total = "Oppo_Total";
		
		public static string sCap_Unavailable = "Unavailable";
		public static string sCap_Total = "Total";
	
		public static string sCap_System = "System";
		
		public static string sCap_Close = "Close";
	
		public static string sCap_CreateCommunication = "CreateCommunication";
		public static string sCap_BlockName = "BlockName";
		public static string sCap_BlockType = "BlockType";
		public static string sCap_CopyExistingBlock = "CopyExistingBlock";
		public static string sCap_UseGroup = "UseGroup";
		public static string sCap_UseBlock = "UseBlock";
		
		public static string sCap_Today = "Today";
		public static string sCap_Tomorrow = "Tomorrow";
		/// <summary>
		/// The value "Todayat" runs two words together with a lower-case a, while sCap_Today holds
		/// "Today"; a StartsWith("Today") test matches both.
		/// </summary>
		public static string sCap_TodayAt = "Todayat";
		
		public static string sCap_FieldCaption = "FieldCaption";
		
		public static string sCap_Business = "Business";
		public static string sCap_Fax  = "Fax";
		
		public static string sCap_Exclude = "Exclude";
		public static string sCap_UploadingTo = "Uploadingto";
		/// <summary>
		/// The value is a lower-case phrase with spaces; an ordinal comparison fails against any
		/// capitalised form such as "Default for unknown devices".
		/// </summary>
		public static string sCap_defaultforunknowndevices = "default for unknown devices";
		
		public static string sCap_DisabledUser = "DisabledUser"; 
		/// <summary>
		/// sCap_IsTemplate adds "User" in its value ("IsTemplateUser"), while sCap_DisabledUser
		/// just above holds its name unchanged.
		/// </summary>
		public static string sCap_IsTemplate = "IsTemplateUser";

		public static string sCap_ReportContainsNoData = "ReportContainsNoData";

		public static string sCap_ReAssignOnly = "Reassignonly";
		/// <summary>
		/// The field name speaks of component access while the value is "Accessdenied" with a
		/// lower-case d; sCap_ReAssignOnly's value is likewise "Reassignonly", lower case after the
		/// R.
		/// </summary>
		public static string sCap_ComponentAccess = "Accessdenied";
		public static string sCap_ListIsTooLong = "ListIsTooLong";
		/// <summary>
		/// The create value abbreviates Oppo ("Create New Oppo Item") while the change and delete
		/// values spell "Opportunity Item" in full, so the three do not share one stem.
		/// </summary>
		public static string sCap_GenOppItemCreate = "Create New Oppo Item";
		public static string sCap_GenOpportunityItemChange = "Change Opportunity Item";
		public static string sCap_GenOpportunityItemDelete = "Delete Opportunity Item";

		public static string sCap_SelectEmailSubject = "Select Email Subject";
		public static string sCap_SelectProducts = "Select Products";
		public static string sCap_DuplicateProducts = "Duplicate Products";
		public static string sCap_NoItemsSelected = "No Items Selected";
		public static string sCap_CreateFollowup = "Create Follow-up";
		public static string sCap_Conflict = "ConflictsWith";
		public static string sCap_ResettingTimes = "ResettingTimes";
		
		public static string sCap_SaveTemplateAs = "SaveTemplateAs";
		public static string sCap_SearchCriteriaList = "SearchCriteriaList";
		public static string sCap_Nag = "ewaredemoversion";

		public static string sCap_All = "All";
		public static string sCap_None = "None";
		/// <summary>
		/// The value "ExplainHowToSave" shares only the Explain start with the field name.
		/// </summary>
		public static string sCap_ExplainSaveMethod = "ExplainHowToSave";
		public static string sCap_WorkFlowActions = "WorkflowActions";
		
		public static string sCap_Dismiss = "Dismiss";
		public static string sCap_DismissAll = "DismissAll";
		/// <summary>
		/// The snooze value ends with a colon ("Snoozefor:") and has a lower-case f; sCap_SnoozeAll
		/// next to it has neither.
		/// </summary>
		public static string sCap_SnoozeFor = "Snoozefor:";
		public static string sCap_SnoozeAll = "SnoozeAll";
		
		public static string sCap_WkActions = "Actions";
		public static string sCap_WkNotification = "Notification";
		public static string sCap_WkNotifications = "Notifications";
		/// <summary>
		/// Holds "Workflow", the same text as sFam_EWorkflow; sCap_WorkFlowActions above holds
		/// "WorkflowActions", with a lower-case f unlike its name.
		/// </summary>
		public static string sCap_WorkFlowRules = "Workflow";
		
		public static string sCap_WorkFlowDiag = "WorkFlowDiag";
		public static string sCap_CompanyDiag = "CompanyDiag";
		public static string sCap_Pre = "Pre";
		public static string sCap_Time = "Time";
		public static string sCap_New = "New";
		
		public static string sCap_When = "When";
		public static string sCap_Notify = "Notify";
		public static string sCap_Message = "Message";
		/// <summary>
		/// Holds "Email", the same text as sCap_TabEmail and sCap_EmailAdmin, while sFam_Email
		/// holds lower-case "email".
		/// </summary>
		public static string sCap_eMail = "Email";
		public static string sCap_Document = "Document"; 
		public static string sCap_SP = "SP";
		public static string sCap_Field= "Field";
		public static string sCap_Previous = "Previous";

		public static string sCap_Other = "Other";
		public static string sCap_NoCompanyPeople = "NoCompanyPeople";
		/// <summary>
		/// sCap_CompanyMainAddress holds "MainAddress" without the Company part, so it does not
		/// start with "Company" as sCap_CompanyPeople and sCap_CompanyBrowser do.
		/// </summary>
		public static string sCap_CompanyMainAddress = "MainAddress";
		public static string sCap_AllRelated = "AllRelated";
		public static string sCap_CloseRelated = "CloseRelated";
		public static string sCap_CompanyPeople = "CompanyPeople";
		public static string sCap_CompanyBrowser = "CompanyBrowser";
		public static string sCap_Title = "Title";
		public static string sCap_Phone = "Phone";
		public static string sCap_UnknownDept = "UnknownDept";
	
		public static string sCap_ChartPerson = "ChartPerson";
		public static string sCap_Communication = "Communication";
		public static string sCap_Opportunity = "Opportunity";
		public static string sCap_Case = "Case";
        public static string sCap_Lead = "Lead";

		/// <summary>
		/// These two admin values are phrases with spaces ("Duplicate Team Member", "No User
		/// Selected"), while sCap_NoReassignUserSelected near the end holds the run-together
		/// "NoUserSelected", so the two no-user values differ.
		/// </summary>
		public static string sCap_DuplicateTeamMember = "Duplicate Team Member";
		public static string sCap_NoUserSelected = "No User Selected";
		public static string sCap_UserAdmin = "Users";
		public static string sCap_ChannelAdmin = "Channels";
		public static string sCap_EmailAdmin = "Email";
		public static string sCap_CustomisationAdmin = "Customisation";
		public static string sCap_LocksAdmin = "Locks";
		public static string sCap_LookupsAdmin = "Lookups";
		public static string sCap_TranslationAdmin = "Translations"; 
		public static string sCap_TemplateAdmin = "Templates"; 
		public static string sCap_ConfigList = "Configuration"; 
		public static string sCap_ProductAdmin = "Products"; 
		public static string sCap_DataUpload = "UpLoadData";
		public static string sCap_Database = "Database";
		public static string sCap_TerritoryAdmin = "Security";
		public static string sCap_UTTerritoryAdmin = "UTSecurity";
		
		public static string sCap_Devices = "Devices";
		public static string sCap_UserActivityHistory = "UserActivityHistory";

		/// <summary>
		/// The Solo and Replication families precede the synchronisation keys below. Several of
		/// those keys embed sCap_valbeRen's text in their values.
		/// </summary>
		public static string sFam_Solo = "Solo";

		public static string sFam_Replication = "Replication";

		public static string sCap_TabServerSynch= "ServerSynch";
		public static string sCap_TabClientSynch = "ClientSynch";
		public static string sCap_TabSoloConfig = "SoloConfig";
		public static string sCap_SoloServer = "valbeRen_Solo_Server";
		public static string sCap_SoloClient = "valbeRen_Solo_Client";
		public static string sCap_Synchronise = "Synchronise";
		public static string sCap_Disable = "Disable";
		public static string sCap_Machine = "Machine";
		public static string sCap_AllocatedUser = "AllocatedUser";
		
		public static string sCap_NoDocumentServer = "NoDocumentServer";
		public static string sCap_IdsAndSnapshot = "IdsAndSnapshot";
		public static string sCap_JustSnapshot = "JustSnapshot";
		public static string sCap_Viewconflicts = "ViewConflicts";
		public static string sCap_ClearConflicts = "ClearConflicts";
		public static string sCap_TimeoutInSynch = "SynchTimeout";
		public static string sCap_ErrorsInSnapshot = "ErrorsInSnapshot";


		public static string sCap_EmailAddresses = "EmailAddresses";
		public static string sCap_EmailTemplates = "EmailTemplates";
		public static string sCap_EmailServices = "EmailServices";
		public static string sCap_EmailServicesI = "EmailServicesI";
		public static string sCap_EmailFromAddress = "EmailFromAddress";
		public static string sCap_DocStatus = "Document Sync status";
		public static string sCap_LastRunDate = "Last Run Date";
		public static string sCap_CurrentExecutionStatus = "Current Execution Status";
		public static string sCap_RetrieveChangedSince = "Retrieve Changed Since";
		public static string sCap_StoreChangedSince = "Store Changed Since";
		public static string sCap_NoItemsToRetrieve = "No Items To Retrieve";
		public static string sCap_NoItemsToStore = "No Items To Store";
		public static string sCap_FullRetrieve = "Full Retrieve";
		public static string sCap_Conflicts = "Conflicts";
		public static string sCap_NoConflicts = "No Conflicts";
		public static string sCap_ConflictUpdate = "Conflict update with";
		public static string sCap_ConflictNew = "New Doc already exists";
		public static string sCap_FilesBeingUpdated = "Files being updated are:";
		public static string sCap_NoFilesBeingUpdated = "No files being updated";
		public static string sCap_NewEmail = "NewEmail";
		public static string sCap_NewTask = "NewTask";
		public static string sCap_QuickNewTask = "QuickNewTask";
		public static string sCap_SeeToday = "SeeToday";
		
		public static string sCap_Tasks = "Tasks";
		public static string sCap_Appointments = "Appointments";
		
		public static string sCap_Path = "Path";
		public static string sCap_AddKBItem = "AddKBItem";

		public static string sCap_Drilldown = "Drilldown";
		public static string sCap_NoDrill = "NoDrill";
		public static string sCap_KBNotFound = "KBNotFound";
		public static string sCap_KBFind = "KBFind";
		public static string sCap_EditTheDocument = "EditDocument";
	
		public static string sCap_DupeMatchRule = "DupeMatchRule";
		public static string sCap_CertaintyPercent = "CertaintyPercent";
		
		public static string sCap_ErrorValidation = "ErrorValidation"; 
		public static string sCap_ErrorValidationDelete = "ErrValidationDotNetDelete"; 
		public static string sCap_FilterError = "FilterError";
		public static string sCap_ErrOppSecurity = "ErrOppSecurity";
		public static string sCap_ErrCaseSecurity = "ErrCaseSecurity";
		public static string sCap_ErrCommSecurity = "ErrCommSecurity";
		public static string sCap_Errors = "Errors";

		public static string sCap_ErrNoCurrencyRate = "ErrNoCurrencyRate";
		public static string sCap_ErrNoBaseCurrencyDefined = "ErrNoBaseCurrencyDefined";
		public static string sCap_ErrNoCurrencyDefined = "ErrNoCurrencyDefined";
		public static string sCap_ErrNoUserCurrencyDefined = "ErrNoUserCurrencyDefined";
		public static string sCap_ErrCapRequired = "ErrCapRequired";
		public static string sCap_ErrRequiredNotRO = "ErrRequiredNotRO"; 
		public static string sCap_FamilyRequired= "ErrFamilyRequired";
		public static string sCap_ErrDeltaMinutes = "ErrDeltaMinutes"; 
		public static string sCap_ErrUniqueFieldname= "ErrUniqueFieldName"; 
		public static string sCap_ErrValidColNameText = "ErrValidColNameText"; 
		public static string sCap_ErrValidColNameValue = "ErrValidColNameValue"; 
		public static string sCap_InfoNewDuplicate = "NewDuplicate";
		public static string sCap_InfoEditDuplicate = "EditDuplicate";
		public static string sCap_InvalidCharInPhNo = "InvalidCharInPhNo";
		public static string sCap_SLAErrorValidation = "SLAErrorValidation";
		public static string sCap_SLAErrorCloseIn = "SLAErrorCloseIn";
		public static string sCap_ErrNoPerm = "ErrNoPerm";

		public static string sCap_ErrMoneyOverflow = "MoneyOverFlowError";

		public static string sCap_ErrorMapValidation = "ExistsAlready";
		public static string sCap_ErrorMapValidation2 = "DifferentTypes";
		public static string sCap_ErrorMapValidation3 = "DifferentLength";
		
		public static string sCap_ErrAdmChangeMove = "ErrAdmChangeMove";
		public static string sCap_ErrAdmChangeSave = "ErrAdmChangeSave";
		public static string sCap_ErrAdmFieldIncluded = "ErrAdmFieldIncluded";
		public static string sCap_ErrAdmFieldMustSelect = "ErrAdmFieldMustSelect";
		public static string sCap_ErrAdmFileName = "ErrAdmFileName";
		public static string sCap_ErrAdmFunctionName = "ErrAdmFuncName";
		public static string sCap_ErrAdmUniqCaption = "ErrAdmUniqCaption";
		public static string sCap_ErrAdmNoName = "ErrAdmNoName";
		public static string sCap_ErrAdmUniqObject = "ErrAdmUniqObject";
		public static string sCap_ErrValidTable = "ErrValidTable";
		public static string sCap_ErrAdmBlankBlocks = "ErrAdmBlankBlocks";
		public static string sCap_NoCustomScreens = "NoCustomScreens";
		public static string sCap_NoCustomLists = "NoCustomLists";
		public static string sCap_ErrAdmUniqDevice = "ErrAdmUniqDevice";

		
		public static string sCap_MonToCurrWarning = "MonToCurrWarning";

		public static string sCap_VagueTableError = "TableError";

		public static string sCap_EmailQuotaExceeded = "Daily email quota would be exceeded"; 

		public static string sCap_SMSMobileError = "ErrSMSMobile";

		public static string sCap_ReadRuleError = "ErrReadRule"; 


		public static string sCap_WrongTableError = "ErrWrongTable"; 

		public static string sCap_AggregateViewField = "AggregateViewField"; 

		
		public static string sFam_Grid = "Grid";
		public static string sFam_Errors = "Errors";
		public static string sCap_BlankFileNameError = "BlankFileNameErr";
		public static string sCap_ExistingFileNameError = "ExistingFileNameErr";
		
		public static string sCap_XlsNotInstalled = "XlsNotInstalled";
		public static string sCap_UnabletoUploadFile = "UnabletoUploadFile";
		public static string sCap_UploadFileTooLong = "UploadFileTooLong";
		public static string sCap_UploadFileNameEmpty = "UploadFilenameEmpty";
		public static string sCap_FormNotMultiPart = "FormnotmultipartunabletoUploadfile";
		public static string sCap_scripttimedout = "scripttimedout";

		public static string sCap_Channelorusermustbefilledin = "Channelorusermustbefilledin";
		public static string sCap_AllocatedUserRemoved = "AllocatedUserRemoved";
		public static string sCap_CantChangeDefUserNoSecurity = "CannotChangeDefUserNoSecurity";
		public static string sCap_BadExtnMinInConfig = "BadExtnMinInConfig";
		public static string sCap_BadExtnMaxInConfig = "BadExtnMaxInConfig";
		public static string sCap_Errtryingtoreferencesystemaction = "Errtryingtorefersystemaction";
		public static string sCap_doesnotexist = "doesnotexist";
		public static string sCap_IdFieldmustexistonTable = "IdFieldmustexistonTable";
		public static string sCap_IdFilledIfPrefixIsFilled = "IdFilledIfPrefixIsFilled";
		public static string sCap_TopEntityMustHavePrefix = "Top level entity must have prefix";
		public static string sCap_TableMustHaveeWareFixedFields = "TableMustHaveeWareFixedFields";
		public static string sCap_ErrorOpeningDatabase = "Erroropeningdatabase";
		public static string sCap_ErrinUpdatingOppTotal = "ErrinUpdatingOppTotal";

		public static string sCap_ErrorevaluatingpriceProduct = "ErrorevaluatingpriceProduct";
		public static string sCap_ErrorevalQuotedpriceProduct = "ErrorevalQuotedpriceProduct";

		public static string sCap_Personalreadyused = "Personalreadyused"; 
		public static string sCap_Blankpwdnotallowed = "Blankpwdnotallowed"; 
		public static string sCap_MinPwd = "Pwdmustbeminimumof";
		public static string sCap_characters = "characters";
		public static string sCap_NoDuplicateLogonId = "NoDuplicateLogonId";
		public static string sCap_NoDuplicateEmailAddress = "NoDuplicateEmailAddress";
		public static string sCap_CannotChangeAdminPermission = "CannotChangeAdminPermission";
		public static string sCap_CannotRollUp = "CannotRollUp";
		public static string sCap_CannotdeleteownUserRec = "CannotdeleteownUserRec";
		public static string sCap_ErrRetrievingUserdetails = "ErrRetrievingUserdetails";
		public static string sCap_Maximumnumberof = "Maximumnumberof";
		public static string sCap_UserLicensesused = "UserLicensesused";
		public static string sCap_UpgradeLicenseLevel = "UpgradeLicenseLevel";

		public static string sCap_ErrorinWhereclause = "ErrorinWhereclause";
		public static string sCap_InvalidActions = "InvalidActionsForRule";
		public static string sCap_InvalidWorkflowExecSql = "InvalidWorkflowExecSql";

		public static string sCap_Error = "Error";
		public static string sCap_RecNotFoundNoSecuityPermission = "RecNotFoundNoSecuityPermission";
		public static string sCap_PermissionDenied = "PermissionDenied";

		public static string sCap_FieldsToBeAddedToCommScreen = "FieldsToBeAddedToCommScreen";

		public static string sCap_missingfields = "missingfields";
		public static string sCap_ProductHasNoListPrice = "ProductHasNoListPrice";

		public static string sCap_NoTemplateSupplied = "NoTemplatesupplied";
		public static string sCap_FailedDeleteOfUploadedTempltFile = "FailedDeleteOfUploadedTempltFile";
		public static string sCap_ThereareErrors = "ThereareErrors";
		public static string sCap_UpgradeLicense = "UpgradeLicenseToAddMoreUsers";
		public static string sCap_OnlyAdminOnValberenCanUsethisFunc = "OnlyAdminOnValberenCanUsethisFunc";
		public static string sCap_SQLProblem = "SQLProblem";

        public static string sCap_DescFieldMustExistOnTable = "DescFieldMustExistOnTable";
		public static string sCap_WorkflowFieldMustExistOnTable = "WorkflowFieldMustExistOnTable";
		
		
		public static string sCap_FieldMustExistOnTable = "FieldMustExistOnTable";

		public static string sCap_TerrTableMissingTopmostTerritory = "TerrTableMissingTopmostTerritory";
		public static string sCap_TooManyChildren = "TooManyChildren";
		public static string sCap_RebalanceNeeded = "RebalanceNeeded";
		public static string sCap_RebalanceStarted = "Rebalance started";
		public static string sCap_TerrMergeStarted = "TerrMergestarted";
		public static string sCap_TerrMoveStarted = "TerrMoveStarted";
		public static string sCap_TerritoryFinishedMove = "TerritoryFinishedMove";
		public static string sCap_TerrUpdatedone = "TerrUpdatedone";
		public static string sCap_TerrUpdateMergeingFrom = "TerrUpdateMergeingFrom";
		public static string sCap_TerrMergeProgress = "MergeProgress";
		public static string sCap_TerrUpdateMergeingTo = "TerrUpdateMergeingTo";
		public static string sCap_TerrUpdateMoveingFrom = "TerrUpdateMoveingFrom";
		public static string sCap_TerrUpdateMoveingTo = "TerrUpdateMoveingTo";
		public static string sCap_TerrReBalanceCompleted = "ReBalanceCompleted";
		public static string sCap_TerrMissing = "TerrMissing";
		public static string sCap_TerrMergeUsers = "MergeUsers";
		public static string sCap_TerrMergeKids = "MergeKids";
		public static string sCap_TerrMergeCollapseTree = "MergeCollapseTree";
		public static string sCap_TerrMergeCollapseInfo = "MergeCollapseInfo";
		public static string sCap_TerrSourceTargetSame = "TerrSame";
		public static string sCap_TerrSourceMergingToKid = "TerrMergeToKid";
		public static string sCap_TerrMergingNoKids = "TerrMergeNoKids";
		public static string sCap_TerrMergeWarning = "MergeWarning";
		public static string sCap_TerrMoveWarning = "MoveWarning";
		public static string sCap_TerrSelectTarget = "SelectTarget";
		public static string sCap_TerrSelectSource  = "SelectSource";
		public static string sCap_TerrNoLongerExists  = "TerrNoLongerExists";
		public static string sCap_SoloClientsEnabled  = "TerrSoloClientsEnabled";
		public static string sCap_1SoloClientsEnabled  = "Terr1SoloClientsEnabled";
		public static string sCap_SoloClientsEnabledNoOneLogged  = "TerrSoloClientsEnabledNoOneLogged";
		public static string sCap_1SoloClientsEnabledNoOneLogged  = "Terr1SoloClientsEnabledNoOneLogged";
		public static string sCap_TerrNewTerrPrompt = "NewTerrPrompt";
		public static string sCap_TerrEditTerrPrompt = "EditTerrPrompt";
		public static string sCap_TerrRebalProgress = "RebalProgress";
		public static string sCap_UsersOn = "UsersOn";
		public static string sCap_OneUsersOn = "OneUsersOn";

		public static string sCap_ParentNodeTooDeepToSupportChildren = "ParentNodeTooDeepToSupportChildren";

		public static string sCap_PleaseSelectHelpFile = "PleaseSelectHelpFile";

		public static string sCap_InvalidCompNameUseNewOrAddCompName = "InvalidCompNameUseNewOrAddCompName";

		public static string sCap_EnterComponentName = "EnterComponentName";
		public static string sCap_DuplicateCompEnterDiffCompName = "DuplicateCompEnterDiffCompName";
		public static string sCap_InvalidComponentName = "InvalidComponentName.";
		public static string sCap_CompExistsEnterNewCompName = "CompExistsEnterNewCompName";
		public static string sCap_ComponentNameTooLong  = "ComponentNameTooLong";
		public static string sCap_NoDataFound = "NoDataFound";
		public static string sCap_NoChangesSaved = "NoChangesSaved";
		public static string sCap_The = "The";
		public static string sCap_And = "and";
		public static string sCap_Or = "or";
		


		public static string sCap_esFilesNotCreated = "esFilesnotCreated";


		public static string sCap_ErrInvalidSelection = "ErrInvalidSelection";
		public static string sCap_ErrorInvalidData = "ErrorInvalidData";
		public static string sCap_CompInstallFailedDataNotFound = "CompInstallFailedDataNotFound";
		public static string sCap_NoComponentFoundInInfDir = "NoComponentFoundInInfDir";
		public static string sCap_FileNotFound = "FileNotFound";
		public static string sCap_FileMustBeUTF8 = "FileMustBeUTF8";
		public static string sCap_DirdoesNotExist = "DirdoesNotExist";
		public static string sCap_InvalidIntegerValue = "InvalidIntegerValue";
		public static string sCap_InvalidFloatValue = "InvalidFloatValue";
		public static string sCap_InvalidMoneyValue = "InvalidMoneyValue";
		public static string sCap_InvalidDateTimeValue = "InvalidDateTimeValue";
		public static string sCap_StringTruncated = "String Truncated";
		public static string sCap_InvalidCompanyDetails = "InvalidCompanyDetails";
		public static string sCap_InvalidPersonDetails = "InvalidPersonDetails";
		public static string sCap_InvalidAddressDetails = "InvalidAddressDetails";
		public static string sCap_BlankCompanyDetails = "BlankCompanyDetails";
		public static string sCap_BlankPersonDetails = "BlankPersonDetails";
		public static string sCap_DuplicateCompany = "DuplicateCompany";
		public static string sCap_DuplicatePerson = "DuplicatePerson";
		public static string sCap_ErrorReadingfileData = "ErrorReadingFileData";
		public static string sCap_ErrorDeleteRootTerritory = "ErrDelRootTerritory";
		public static string sCap_ErrorDeleteTerritory = "ErrDelTerritory";
		public static string sCap_ConfirmRebal = "Confirm Rebal";
		public static string sCap_MayTakeAWhile = "MayTakeAWhile";
		public static string sCap_AttentionMerge = "AttentionMerge";
		public static string sCap_AttentionMove = "AttentionMove";
		public static string sCap_AttentionRebal = "AttentionRebal";
		public static string sCap_MergeUsers = "MergeUsers";
		public static string sCap_MergeKids = "MergeKids";
		public static string sCap_MergeCollapse = "MergeCollapse";
		public static string sCap_ErrMovingIntoYourChild = "ErrMovingIntoYourChild";
		public static string sCap_ErrMovingRoot = "ErrMovingRoot";
		public static string sCap_ErrSameParent = "ErrSameParent";
		public static string sCap_NewTerritory = "New Territory";
		public static string sCap_EditTerritory = "Edit Territory";
		public static string sCap_MoveTerritory = "Move Territory";
		public static string sCap_MergeTerritory = "Merge Territory";
		public static string sCap_RebalTerritory = "TerritoryRebalance";
		public static string sCap_NewTerritoryDesc = "New Territory Desc";
		public static string sCap_EditTerritoryDesc = "Edit Territory Desc";
		public static string sCap_MoveTerritoryDesc = "Move Territory Desc";
		public static string sCap_MergeTerritoryDesc = "Merge Territory Desc";
		public static string sCap_RebalTerritoryDesc = "TerritoryRebalanceDesc";
		public static string sCap_TerritoryAdminMenu = "TerritoryAdminMenu";
		public static string sCap_SecurityAdminMenu = "SecurityAdminMenu";
		public static string sCap_SecurityAdminMenuDesc = "SecurityAdminMenuDesc";
		public static string sCap_TerritoryAdminMenuDesc = "TerritoryAdminMenuDesc";
		public static string sCap_TerritoryAdminNewIntro = "TerritoryAdminNewIntro";
		public static string sCap_TerritoryAdminEditIntro = "TerritoryAdminEditIntro";
		public static string sCap_TerritoryAdminMoveIntro = "TerritoryAdminMoveIntro";
		public static string sCap_TerritoryAdminMergeIntro = "TerritoryAdminMergeIntro";
		public static string sCap_TerritorySelectParent   = "TerritorySelectParent";
		public static string sCap_TerritorySelectParentEdit  = "TerritorySelectParentEdit";
		public static string sCap_ErrWrongParameter = "ErrWrongParameter";


		public static string sCap_SMTPServiceNotInstalled = "SMTPServiceNotInstalled";
		public static string sCap_CDONTSNotInstalled = "CDONTSNotInstalled";
		public static string sCap_NoDefaultFrom = "NoDefaultFrom";
		public static string sCap_ClearTempEmailDirError = "ClearTempEmailDirError";
		public static string sCap_CopyAttachmentError = "CopyAttachmentError";
		public static string sCap_SearchTempDirError = "SearchTempDirError";
		public static string sCap_EmailDirCreateError = "EmailDirCreateError";
		public static string sCap_ReplaceFieldsError = "ReplaceFieldsError";
		public static string sCap_EmailDirAlreadyExists = "EmailDirAlreadyExists";
		public static string sCap_OutstandingComm = "OutstandingComm";
		public static string sCap_OutstandingOppo = "OutstandingOppo";
		public static string sCap_OutstandingCase = "OutstandingCase";
		public static string sCap_NoRightsDeletePerson = "NoRightsDeletePerson";
		public static string sCap_NoRightsDeletePeople = "NoRightsDeletePeople";
		public static string sCap_DuplicateLogonIds = "DuplicateLogonIds";
		public static string sCap_TimeZoneMismatch = "TimeZoneMismatch";
		
		public static string sCap_ClientSync = "Outlook Client Synchronization";
		public static string sCap_Errorreturnedcreating = "Errorreturnedcreating";
		public static string sCap_ErrordeletingSub = "Error_deleting_Sub";
		public static string sCap_ErrDisablingSubscriber = "ErrDisablingSubscriber";
		public static string sCap_Errorenabling = "Errorenabling";
		public static string sCap_asSubscriber = "asSubscriber";
		public static string sCap_ErrCreatingServerSubscription = "ErrCreatingServerSubscription";

		public static string sCap_CannotHyperlinkField = "ErrCannotHyperlinkField";
		public static string sCap_ErrReportNumberOutOfRange = "PageNumberOutofRange";
		public static string sCap_GridTooLarge = "GridTooLarge";

		public static string sCap_NoRecipient = "NoRecipient";
		public static string sFam_CommActionMap= "CommActionMap";
		public static string sFam_Information = "Information";
		public static string sCap_NullUpdatedDate = "NullUpdatedDate";

		public static string sCap_CannotFindPerson = "CannotFindPerson";
		public static string sCap_ConfigSysSettings = "System Behaviour";
		public static string sCap_ConfigSysSync = "Synchronisation";
		public static string sCap_ConfigSyncContacts= "ContactOptions";
		public static string sCap_ConfigDatabase = "Database";
		public static string sCap_ConfigDocstore = "Documents/Reports";
		public static string sCap_ConfigEmail = "Email/SMS";
		public static string sCap_ConfigWorkflow = "Workflow/Escalation";
		public static string sCap_ConfigFileit = "Fileit";
		public static string sCap_ConfigWebService = "Web Services";
		
		public static string sCap_ConfigUser = "User";
		public static string sCap_ConfigCleanName = "Company Clean Up";
		public static string sCap_ConfigEditWarning = "ConfigEditWarning";
		
		public static string sCap_ConfigForecast = "Forecasts";
		public static string sCap_Quarter = "Quarter";
		public static string sCap_SelectQuarter = "SelectQuarter";
		public static string sCap_ViewQuarter = "ViewQuarter";
		public static string sCap_UpdateScenario = "UpdateScenario";
		public static string sCap_OppoView = "ViewOppo";
		public static string sCap_ForecastRights = "ForecastRights";
		public static string sCap_NoForecast = "NoForecast";
		public static string sCap_ErrorSaving = "ErrorSaving";
		public static string sCap_NoForecastDetails = "NoForecastDetails";
		public static string sCap_Forecast = "Forecast";
		public static string sCap_ForecastQuota = "fcst_quota";
		public static string sCap_ForecastLikely = "fcst_likely";
		public static string sCap_ForecastCommit = "fcst_commit";
		public static string sCap_ForecastBestCase = "fcst_bestcase";
		public static string sCap_ForecastClosed = "fcst_closed";
		public static string sCap_ForecastPipeline = "fcst_pipeline";
		public static string sCap_ManAsses = "Managers Assessment";
		public static string sCap_ButtonSubmit = "Submit";
		public static string sCap_TabOppoHistory = "OppoHistory";
		public static string sFam_EForecastList = "EForecastList";

		public static string sFam_TrueFalse = "TrueFalse";
		public static string sFam_TrueFalseisNull = "TrueFalseisNull";
		public static string sCap_True = "True";
		public static string sCap_False = "False";
		
		public static string sFam_YesNo = "YesNo";
		public static string sFam_Month = "Month";
		public static string sCap_Yes = "Y";
		public static string sCap_No = "N";
		public static string sFam_POPMAPI = "POPMAPI";

		public static string sCap_SSEntities = "SS_Entities";
		public static string sCap_SSSearchTables = "SS_SearchTables";
		public static string sCap_SSViewFields = "SS_ViewFields";
		public static string sCap_SSIdFields = "SS_IdFields";
		
		public static string sFam_WapCommView = "WapCommView";
		public static string sFam_WapTrans = "WapFamily";

		
		public static string sCap_AdminHome = "AdminHome";
		public static string sCap_NullPersonsOnly = "NullPersonsOnly";
		public static string sCap_VisitorList = "VisitorList";

		public static string sCap_SelfService = "SelfService";
		public static string sCap_ConfigSelfService = "SelfServiceConfig";
		public static string sCap_VisitorMaint = "VisitorMaint";
		public static string sCap_VisitorMaintRow = "VisitorMaintRow";

		public static string sCap_ErrSelfServiceInit = "ErrSelfServiceInit";

		public static string sFam_Comm_action= "Comm_action";
		public static string sFam_Comm_type= "Comm_type";
		public static string sFam_Comm_status = "Comm_status";
		public static string sFam_Comm_priority= "Comm_priority";


		public static string sFam_Fileit = "Fileit";
		public static string sCap_FileCRM = "FileCRM";
		public static string sCap_FileCRMSummary = "FileCRMSummary";
		public static string sCap_FileCRMDetails = "FileCRMDetails";
		public static string sCap_FileCRMSenderNotFound = "FileCRMSenderNotFound";
		
		public static string sCap_FileMail = "FileMail";
		public static string sCap_AssociatedEmail = "AssociatedEmail";
		public static string sCap_ShouldBeUnique = "ShouldBeUnique";
		public static string sCap_NotAssociated = "NotAssociated";
		public static string sCap_CouldNotSaveForAtt = "CouldNotSaveForAtt";
		public static string sCap_CouldNotSaveAttachment  ="CouldNotSaveAttachment";
	
		public static string sCap_ErrorOnInsert = "ErrorOnInsert";
		public static string sCap_SuccessOnInsert = "SuccessOnInsert";
		public static string sCap_NoValidEmailAddress = "NoValidEmailAddress";
		public static string sCap_AddressIs = "Address is";
		public static string sCap_OriginalMsgSentBy = "OriginalMsgSentBy";
		
		public static string sCap_FileitReply = "FileitReply";

		public static string sCap_DataBaseSystemError = "DataBaseSystemError";
		public static string sCap_FileIt_NoCompany = "FileIt_NoCompany";
		public static string sCap_FileIt_NoPerson = "FileIt_NoPerson";
		public static string sCap_FileIt_NoOppoCase = "FileIt_NoOppoCase";
		public static string sCap_FileIt_OppoCase = "FileIt_OppoCase";
		public static string sCap_FileIt_FileByOriginalSentDT = "FileIt_FileByOriginalSentDT";
		public static string sCap_FileIt_FileByOriginalReceiveDT = "FileIt_FileByOriginalReceiveDT";
		public static string sCap_FileIt_FileByCurrentDT = "FileIt_FileByCurrentDT";
		public static string sCap_MsgSender = "msg_Sender";
		public static string sCap_MsgSenderName = "msg_Sender_Name";
		public static string sCap_MsgRecipients = "msg_Recipients";
		public static string sCap_MsgCC = "msg_CC";
		public static string sCap_MsgBCC = "msg_BCC";
		public static string sCap_MsgSubject = "msg_Subject";
		public static string sCap_MsgBody = "msg_Body";
		public static string sCap_MsgSendButton = "SendMessage";
		public static string sCap_MsgTitle = "MessengerTitle";
				
		public static string sCap_Unassigned = "Unassigned";
		public static string sCap_CurrentUser = "CurrentUser";
	
		public static string sCap_DBNewOpportunity = "DBNewOpportunity";
		public static string sCap_DBNewCase = "DBNewCase";
		public static string sCap_DBCompletedTask = "DBCompletedTask";
		public static string sCap_DBExistingOpportunity = "DBExistingOpportunity";
		public static string sCap_DBExistingCase = "DBExistingCase";
		public static string sCap_DBNewDocument = "DBNewDocument";
		public static string sCap_DBFileDocument = "DBFileDocument";
		public static string sCap_DBScheduleTask = "DBScheduleTask";
		public static string sCap_DBScheduleAppointment = "DBScheduleAppointment";
		
		public static string sCap_ButtonDocuments = "Documents";

		public static string sCap_TabNewBlock = "NewBlock";
		public static string sFam_Contents = "Contents";
		public static string sCap_Block = "Block";

		public static string sCap_Screen = "Screen";
		public static string sCap_List = "List";
		public static string sCap_TabGroup = "TabGroup";
		public static string sCap_Properties = "Properties";
		public static string sCap_TabMaintainTabs = "MaintTabDef";
		public static string sCap_TabMaintainBlock = "MaintBlockDef";

		public static string sCap_Customise = "Customise";
		public static string sCap_DefaultToDo = "DefaultToDo";
		
		/// <summary>
		/// These preference keys are lower case, except "Calendar" and "myValberen". Case matters
		/// under a case-sensitive lookup.
		/// </summary>
		public static string sCap_Splash = "splash";
		public static string sCap_ToDo = "todo";
		public static string sCap_calendar = "Calendar";
		public static string sCap_casepref = "case";
		public static string sCap_oppopref = "oppo";
		public static string sCap_leadpref = "lead";
		public static string sCap_myValberenPref = "myValberen";
		
		public static string sCap_DateFormat = "userdateformat";
		public static string sCap_TimeFormat = "usertimeformat";
		
		public static string sCap_Recent = "Recent";
		
		public static string sFam_TemplateNames = "templatenames";
		public static string sFam_TemplateFiles = "templatefiles";
		public static string sFam_ColJump = "coljump";
		
		public static string sFam_AMPM = "AMPM";
		public static string sCap_Am = "Am";
		public static string sCap_Pm = "Pm";
		
		public static string sFam_CalendarView = "CalendarView";
		
		public static string sCap_ButtonNewLanguage = "NewLanguage";

		public static string sCap_ErrLangCodeReq = "ErrLangCodeReq";
		public static string sCap_ErrLangNameReq = "ErrLangNameReq";
		public static string sCap_ErrLangExists = "ErrLangExists";
		public static string sCap_TabLangEntry = "LangEntry";
		public static string sCap_TabLangProps = "LangProps";
		public static string sCap_ButtonRecurrence = "Recurrence";
		public static string sCap_ChangeAllOccurrences = "ChangeAllOccurrences";
		public static string sCap_ErrTooManyOccurrences = "ErrTooManyOccurrences";
		public static string sCap_FixRecurrenceDates = "FixRecurrence";
		public static string sCap_ErrDuplicateWorkflowAction = "ErrDupeWorkflowAction";

		public static string sCap_ErrNoLibraryFile = "ErrNoLibraryFile";
		public static string sCap_AttachmentTooBig = "AttachmentTooBig";
		
		public static string sCap_MatchRulesAdmin = "MatchRulesAdmin";
		public static string sCap_MatchRulesEntity = "MatchRulesEntity";
		public static string sCap_MatchRulesSynonyms = "MatchRulesSynonyms";
		public static string sCap_MatchRulesNew = "MatchRulesNew";
		public static string sCap_MatchRulesEdit = "MatchRulesEdit";
		public static string sCap_MatchRulesDelete = "MatchRulesDelete";
		public static string sCap_MatchRulesView = "MatchRulesView";
		public static string sCap_CompanyDedupesDetected = "CompanyDedupesDetected";
		public static string sCap_PersonDedupesDetected = "PersonDedupesDetected";
		public static string sCap_IndividualDedupesDetected = "IndividualDedupesDetected";
		public static string sCap_DuplicatesDetected = "DuplicatesDetected";
		public static string sCap_TabDedupeDetails = "DedupeDetails";
		
        public static string sCap_NewCampaign = "NewCampaign";
        public static string sCap_ShowCampaign = "Show Campaigns";
        public static string sCap_NewWave = "NewWave";
        public static string sCap_NewWaveItem = "NewWaveItem";
        public static string sCap_SchedulingOptions = "SchedulingOptions";
        public static string sCap_SchedulingPreview = "SchedulingPreview";
        public static string sCap_ExportFileOptions = "ExportFileOptions";
        public static string sCap_EmailOptions = "EmailOptions";
        public static string sCap_TabNewTaskTargetList = "NewTargetListTask";
        public static string sCap_TabNewExportTargetList = "ExportTargetListTask";
        public static string sCap_TabSendEmailTargetList = "SendEmailTargetList";
        public static string sCap_TabCampaigns = "Campaigns";
        public static string sCap_TabCampaign = "Campaign";
        public static string sCap_TabOutBoundCall = "OutBoundCall";
        public static string sCap_TabCampaignCall = "CampaignCall";
        public static string sCap_TabDefaComm = "DefaultCommunication";
        public static string sCap_TabWaves = "Waves";
        public static string sCap_TabWave = "Wave";
        public static string sCap_TabWaveItems = "WaveItems";
        public static string sCap_TabWaveItem = "WaveItem";
        public static string sCap_NewTaskExport = "Export";
        public static string sCap_CampaignTargetList = "MakeTargetListFromCampaignResponses";
                
        public static string sFam_ECampaign = "Campaigns";
		public static string sFam_EWave = "Waves";
		public static string sFam_EWaveItem = "WaveItems";
		
		public static string sCap_ButtonPreview = "Preview";
		public static string sCap_ButtonHideInfo = "HideInfo";
		public static string sCap_ButtonShowInfo = "ShowInfo";
		public static string sCap_ButtonExpand = "Expand";
        public static string sCap_ButtonClose = "Close";
        public static string sCap_ButtonHide = "Hide";
        public static string sCap_ButtonCloseWindow = "CloseWindow";
		
		public static string sCap_CreateNewOpp = "NewOpp";
		public static string sCap_TabNewTargetList = "NewTargetList";
		public static string sCap_Marketing = "Marketing";
		
		public static string sFam_PreviewOptions = "SchedulePreview";
		public static string sCap_ErrTxtExportFile = "ErrTxtExportFile";
		public static string sCap_ErrXlsExportFile = "ErrXlsExportFile";
		public static string sCap_ExportingToFile = "ExportingToFile";

		public static string sCap_TabForecastSelect = "ForecastSelect";
		public static string sCap_TabForecastMyPipe = "ForecastMyPipe";
		public static string sCap_TabForecastMyTeam = "ForecastMyTeam";
		public static string sCap_TabForecastPipeFor = "ForecastPipeFor";
		public static string sCap_TabForecastTeamFor = "ForecastTeamFor";
	
		public static string sCap_Favorites = "Favorites";
		public static string sCap_ErrNoSavePermission = "ErrNoSavePermission";
		public static string sCap_ErrNoDeletePermission = "ErrNoDeletePermission";
		public static string sCap_ErrFileNotExists = "ErrFileNotExists";
		public static string sCap_ErrThereAreErrors = "ErrThereAreErrors";
		public static string sCap_ReportTab1 = "ReportTab1";
		public static string sCap_ReportTab2 = "ReportTab2";
		public static string sCap_AddReportCol = "AddReportColumn";
		public static string sCap_AddSearchCol = "AddSearchColumn";
		public static string sCap_AddSortCol = "AddSortColumn";
		public static string sCap_TitleOptions = "TitleOptions";
		public static string sCap_ReportTitle = "ReportTitle";
		public static string sCap_ShowUser = "ShowUser";
		public static string sCap_ShowRunDate = "ShowRunDate";
		public static string sCap_ShowRecordCount = "ShowRecordCount";
		public static string sCap_0Records = "0Records";
		public static string sCap_1Record = "1Record";
		public static string sCap_xRecords = "xRecords";
		public static string sCap_SortOrders = "SortOrders";
		public static string sCap_GroupOrders = "GroupOrders";
		public static string sCap_Fieldname = "Fieldname";
		public static string sCap_Descending = "Descending";
		public static string sCap_SortOption = "SortOption";
		public static string sFam_SortOption = "SortOption";
		public static string sCap_SortByOrder = "SortByOrder";
		public static string sCap_SortByTranslation = "SortByTranslation";

		public static string sCap_FieldResults = "FieldResults";
		public static string sCap_Average = "Average";
		public static string sCap_Count = "Count";
		public static string sCap_Sum = "Sum";
		public static string sCap_Maximum = "Maximum";
		public static string sCap_Minimum = "Minimum";
		public static string sCap_TotalsType = "TotalsType";
		public static string sCap_DeleteReport = "DeleteReport";
		public static string sCap_DeleteReportHead = "Delete_Report";
		public static string sCap_SearchCriteriaforReport = "SearchCriteriaforReport";
		public static string sCap_IncompleteReport = "IncompleteReport";
		public static string sCap_EnterSearchCriteria = "EnterSearchCriteria";

		public static string sCap_ReportStillRunning = "ReportStillRunning";
		public static string sCap_TitleSettings = "TitleSettings";
		public static string sCap_SummarySettings = "SummarySettings";
		public static string sCap_HeaderSettings = "HeaderSettings";
		public static string sCap_FooterSettings = "FooterSettings";
		public static string sCap_LeftContent = "LeftContent";
		public static string sCap_CentreContent = "CentreContent";
		public static string sCap_RightContent = "RightContent";
		public static string sCap_AddGroupBy = "AddGroupBy";
		public static string sCap_ReportContents = "ReportContents";
		public static string sCap_SearchCriteria = "SearchCriteria";
		public static string sCap_SortReportOn = "SortReportOn";
		public static string sCap_GroupByFields = "GroupByFields";
		public static string sFam_ChartStyle = "ChartStyle";
		public static string sCap_ChartStyle = "ChartStyle";
		public static string sCap_ShowChart = "ShowChart";
		public static string sFam_ReportStyles = "ReportStyles";
		public static string sCap_ReportStyle = "ReportStyle";
		public static string sFam_ReportNames = "ReportNames";
		
		public static string sCap_NotTLContentField = "NotTLContentField";
		public static string sCap_ConfirmDeleteSearches = "ConfirmDeleteSearches";
		public static string sCap_Currency = "Currency";
		
        public static string sFam_InitialFindScreen = "InitialFindScreen";
        public static string sFam_DefaultToDoNoCases = "DefaultToDoNoCases";
        public static string sFam_DefaultToDo = "DefaultToDo";
        

		public static string sCap_TabSecurityDetails = "SecurityDetails";
		public static string sCap_SecurityProfile = "SecurityProfile";
		public static string sCap_Tables = "SecurityTables";
		public static string sCap_ButtonEditMatrix = "EditMatrix";
		public static string sCap_ButtonNewMatrix = "NewMatrix";
	
		public static string sCap_ComponentManager = "ComponentManager"; 
		public static string sCap_ParameterInfo = "Parameter info.";
		public static string sCap_CantHaveSemiInName = "CantHaveSemiInName";
		public static string sCap_CantHaveAtInName = "CantHaveAtInName";
		public static string sFam_UserSecurityProfiles = "usersecurityprofiles";
		public static string sFam_UserSegments = "usersegments";
		public static string sFam_Currency = "currency";
		
		public static string sFam_Component = "Component Manager";
		public static string sFam_ParameterInfo = "Parameter info";

		public static string sCap_AdminTables = "AdminTables";
		public static string sCap_TableProperties = "TableProperties";
		public static string sFam_ETablesSecurity = "ETablesSecurity";
		public static string sCap_PrivilegeView = "privilegeVIEW";
		public static string sCap_PrivilegeUpdate = "privilegeUPDATE";
		public static string sCap_PrivilegeInsert= "privilegeINSERT";
		public static string sCap_PrivilegeDelete= "privilegeDELETE";
		public static string sCap_PrivilegeChanged = "PrivilegeChanged";
		public static string sFam_SecurityClause = "securityclause";
		
		public static string sCap_ProfileSource = "ProfileSource";
		public static string sFam_ProfileSourceList = "profilesourcelist";
		public static string sCap_ButtonCopyProfile = "CopyProfile";
		
		public static string sCap_ErrMapFileMustExist = "MapFileMustExist";
		public static string sCap_ErrMapFileAlreadyExists = "MapFileAlreadyExists";
		public static string sCap_ErrDataFileMustExist = "DataFileMustExist";
		public static string sCap_ErrDataFileExtension = "DataFileExtension";
		public static string sCap_ErrDataFileExtensionZip = "DataFileExtensionZip";
		public static string sCap_ErrorFieldTypeReq = "FieldTypeRequired";
		public static string sCap_ErrorEntityReq = "EntityRequired";
		public static string sCap_ErrorDuplicateMapping = "DuplicateMapping";
		public static string sCap_ErrorMapRequiredFields = "MapRequiredFields";
		public static string sCap_ErrDataUploadInUse = "OtherUserUploading";

		public static string sCap_ErrReadingFiles = "ErrorReadingFiles";

		public static string sCap_TabUnMappedFields = "UnMappedFields";

		public static string sCap_ErrorDedupeRulesRequired = "NoDedupeRules";
		public static string sCap_ErrorPersonDedupeRulesRequired = "NoIndivDedupeRules";
		public static string sCap_ErrorNeedSeparators = "NeedSeparators";
		public static string sCap_ErrorHashesUnbalanced = "HashesUnbalanced";
		
		public static string sCap_TabUploadStep1 = "UploadStep1";
		public static string sCap_TabStep1Details = "UploadStep1Details";
		
 		public static string sCap_TabUploadStep2 = "UploadStep2";
		public static string sCap_TabUploadStep3 = "UploadStep3";
		public static string sCap_TabUploadStep4 = "UploadStep4";
		public static string sCap_TabStep4Details = "UploadStep4Details";
		public static string sCap_UploadWarning = "UploadWarning";
		public static string sCap_TabDataUploadList = "DataUploadList"; 
		public static string sCap_TabDataUploadDelete = "DataUploadDelete"; 
		public static string sCap_TabEditMultiFields = "TabEditMultiField";
		public static string sCap_TabCompanyNameRemove = "RemoveStr";
		public static string sCap_TabCompanyNameReplace = "ReplaceStr";
		
		public static string sCap_TabCompanyNameReplaceWith = "ReplaceStrWith";
		public static string sCap_ButtonToStep2 = "ToStep2";
		public static string sCap_ButtonToStep2Reproc = "ReprocessErrors";
		public static string sCap_ButtonToStep3 = "ToStep3";
		public static string sCap_ButtonToStep4 = "ToStep4";
		public static string sCap_ButtonEditMulti = "EditMultiField";
		public static string sCap_ButtonClearMappings = "ClearMappings";
		public static string sCap_ButtonViewLogFile = "ViewLogFile";
		public static string sCap_ButtonViewErrorFile = "ViewErrorFile";
		public static string sCap_ButtonViewDuplicateFile = "ViewDuplicateFile";
		public static string sCap_ButtonAddRecordAnyway = "AddRecordAnyway";
		public static string sCap_ButtonEditRecordAnyway = "UpdateRecordAnyway";
		
		public static string sFam_UploadLog = "UploadLog";
		public static string sCap_NumProcessed = "NumProcessed";
		public static string sCap_NumIgnored = "NumIgnored";
		public static string sCap_NumNewCompany = "NumNewCompany";
		public static string sCap_NumNewPerson = "NumNewPerson";
		public static string sCap_NumDupCompany = "NumDupCompany";
		public static string sCap_NumDupPerson = "NumDupPerson";
		public static string sCap_NewTargetList = "NewTargetList";
		public static string sCap_FailedRequired = "FailedRequired";
		public static string sCap_FailedInsert = "FailedInsert";
		public static string sCap_ImportFrom = "ImportFrom";
		public static string sCap_Warning = "Warning";
		public static string sCap_Hint = "Hint";
		public static string sCap_Column = "Column";
		public static string sCap_Details = "Details";
		public static string sCap_Row = "Row";
		public static string sCap_MappedTo = "MappedTo";
		public static string sCap_Value = "Value";
		public static string sCap_StartedAt = "StartedAt";
		public static string sCap_RunBy = "RunBy";
		public static string sCap_Type = "type";
		public static string sCap_ButtonEnterCompanyDetails = "EnterCompanyDetails";
		public static string sCap_ButtonIgnoreEnterCompany = "IgnoreEnterCompany";
		public static string sCap_ButtonBackCompanyDedupe = "BackCompanyDedupe";
		public static string sCap_ButtonEnterPersonDetails = "EnterPersonDetails";
		public static string sCap_ButtonIgnoreEnterPerson = "IgnoreEnterPerson";
		public static string sCap_ButtonBackPersonDedupe = "BackPersonDedupe";
		public static string sCap_ButtonEnterIndividualDetails = "EnterIndividualDetails";
		public static string sCap_ButtonIgnoreEnterIndividual = "IgnoreEnterIndividual";
		public static string sCap_ButtonBackIndividualDedupe = "BackIndividualDedupe";
		public static string sCap_ButtonBack = "Back";
		public static string sCap_ButtonIgnoreDuplicate = "IgnoreDuplicate";
		public static string sCap_SendEmail = "SendEmail";
		public static string sCap_SendAnyway = "SendAnyway";
	public static string sCap_SaveAnyway = "SaveAnyway";
		public static string sCap_Reply = "Reply";
		public static string sCap_ReplyAll = "ReplyAll";
		public static string sCap_Pagecount = "PageCount";

		public static string sCap_Windows = "Windows";
		public static string sCap_Mac = "Mac";
		public static string sCap_UnknownOS = "UnknownOS";
		
		public static string sCap_TerritoryRights = "TerrRights";
		public static string sCap_TerritoryPolicies = "TerrPolicies";
		public static string sCap_TerritoryProfiles = "TerrProfiles";
		public static string sCap_PasswordSecurity = "PasswordSecurity";
		public static string sCap_TerritoryPoliciesDesc = "TerrPoliciesDesc";
		public static string sCap_TerritoryProfilesDesc = "TerrProfilesDesc";
		public static string sCap_PasswordSecurityDesc = "PasswordSecurityDesc";
		public static string sCap_TerritoryAdminOnly = "TerrAdmin";

		public static string sCap_TabDevice = "Device";
		public static string sCap_TabUserAgents = "UserAgents";
		public static string sCap_UnassignedUserAgents = "UnassignedUserAgents";
		
		public static string sCap_NewWorkflow = "NewWorkflow";
		
		public static string sCap_ButtonNewRule = "NewRule";
		public static string sCap_ButtonNewState = "NewState";
		public static string sCap_TabWorkflowState = "WorkflowState";
		public static string sCap_ButtonNewTrue = "NewTrue";
		public static string sCap_ButtonNewFalse = "NewFalse";
		public static string sCap_ButtonTree = "WorkflowTree";
		public static string sCap_DeleteState = "DeleteStateTransConfirm";
		public static string sCap_DeleteRule = "DeleteRuleTransConfirm";
		
		public static string sCap_ErrDragPalette = "CannotDragFromPalette";
		public static string sCap_ErrBlankState = "MustFillInAllStatesOnTree";
		public static string sCap_ButtonChangeWorkflow = "ChangeWorkflow";
		
		public static string sCap_EscalationRules = "ViewEscalationRules";
		public static string sCap_NoEditsOnEnabledWF = "NoEditToEnabledWorkflow";

		
		public static string sCap_PocketPC = "PocketPC";
		
		public static string sFam_RepCaptions = "RepCaptions";
		public static string sCap_ButtonPrint = "Print";
		public static string sCap_RepGrandTotal = "GrandTotal";
		public static string sCap_RepGroupTotal = "GroupTotal";
		public static string sCap_RepRowTotal = "RowTotal";
		
		public static string sFam_myValberen = "MyValberen";
		public static string sCap_myValberen = "MyValberen";
		public static string sCap_myValberenSetUp = "MyValberenSetup";
		public static string sCap_myValberenEnabled = "MyValberenEnabled";
		
		public static string sCap_myValberenAvail = "AvailableBlocks";
		public static string sCap_myValberenActive = "ActiveBlocks";
		public static string sCap_myValberenDefScreen = "MyValberenDefScreen";
		public static string sCap_MyValberenAppointment = "MyAppointments";
		public static string sCap_MyValberenTask = "MyTasks";
		public static string sCap_myValberenCont = "MyValberenContainer";
		public static string sCap_myValberenContDef = "DefMyValberenContainer";
		public static string sCap_MyValberenAppDesc = "MyAppointmentsDesc";
		public static string sCap_MyValberenTaskDesc = "MyTasksDesc";
		public static string sCap_MyValberenDescription = "Description";
		
		
		
		public static string sFam_Territories = "Territory";
		
		public static string sFam_MonthName = "MonthName";
		public static string sFam_ShortMonthNames = "ShortMonthNames";
		
		public static string sCap_January = "1";
		public static string sCap_February = "2";
		public static string sCap_March = "3";
		public static string sCap_April = "4";
		public static string sCap_May = "5";
		public static string sCap_June = "6";
		public static string sCap_July = "7";
		public static string sCap_August = "8";
		public static string sCap_September = "9";
		public static string sCap_October = "10";
		public static string sCap_November = "11";
		public static string sCap_December = "12";
		
		public static string sFam_ShortMonthName = "MonthNameShort";
		public static string sCap_Jan = "Jan";
		public static string sCap_Feb = "Feb";
		public static string sCap_Mar = "Mar";
		public static string sCap_Apr = "Apr";
		public static string sCap_Mays = "May";
		public static string sCap_Jun = "Jun";
		public static string sCap_Jul = "Jul";
		public static string sCap_Aug = "Aug";
		public static string sCap_Sep = "Sep";
		public static string sCap_Oct = "Oct";
		public static string sCap_Nov = "Nov";
		public static string sCap_Dec = "Dec";
		public static string sFam_Day = "DaysOfWeekShort";
		
		public static string sCap_DragDropCommQuestion = "DragDropCommQuestion";
		
		public static string sFam_DayName = "DayName";
		public static string sCap_Monday = "Day1";
		public static string sCap_Tuesday = "Day2";
		public static string sCap_Wednesday = "Day3";
		public static string sCap_Thursday = "Day4";
		public static string sCap_Friday = "Day5";
		public static string sCap_Saturday = "Day6";
		public static string sCap_Sunday = "Day7";
		public static string sFam_Oppo_Stage = "Oppo_Stage";
		public static string sFam_case_stage = "case_stage";
		public static string sFam_lead_stage = "lead_stage";
		public static string sFam_Blocks = "Blocks";
		public static string sFam_MailMerge = "MailMerge";
		
		public static string sCap_MergeTemplate = "Select and merge a template document";
		public static string sCap_BlankDocument = "Start with a blank document";
		public static string sCap_NewLocalTemplate = "CreateNewLocalTemplate";
		
		public static string sCap_EditDocument = "Edit the document first";
		public static string sCap_PrintWithoutEdit = "Print Straight Away, without editing";
		public static string sCap_FaxWithoutEdit = "Fax Straight Away, without editing";
		public static string sCap_EmailWithoutEdit = "Email Straight Away, without editing";
		public static string sCap_MergeNoEdit = "MergeNoEdit";
		public static string sCap_NewOnExisting = "NewOnExisting"; 

		public static string sCap_EditBeforeMerge = "EditBeforeMerge";
		public static string sCap_EditGlobalBeforeMerge = "EditGlobalBeforeMerge";
		public static string sFam_Devices = "DeviceNames";

		public static string sFam_Entities = "Entities";

		public static string sFam_DateFormat = "DateFormat";
		public static string sCap_CalendarWeekHeaderFormat = "CalendarFormat";
		public static string sCap_CalendarBodyFormat = "CalendarBodyFormat";
		public static string sCap_CalTopFormatDay = "CalendarTopFormatForDay";
		public static string sCap_CalTopFormatWeek = "CalendarTopFormatForWeek";
		public static string sCap_CalTopFormatMonth = "CalendarTopFormatForMonth";
		public static string sCap_CalTopFormatYear = "CalendarTopFormatForYear";
		public static string sCap_DevCalendarFormat = "DevCalendarFormat";
		public static string sCap_DevCalTopFormatDay = "DevCalendarTopFormatForDay";
		public static string sCap_DevCalTopFormatWeek = "DevCalendarTopFormatForWeek";
		public static string sCap_DevCalTopFormatMonth = "DevCalendarTopFormatForMonth";
		public static string sCap_DevCalTopFormatYear = "DevCalendarTopFormatForYear";

		public static string sFam_GenMessages = "GenMessages";
		public static string sCap_GenMConvertLead = "NoPersonSelectedConvertLeadtoOpp";
		public static string sCap_GenMConvertLeadPerson = "NoPersonOnlySelected";
		public static string sCap_SaveForecast = "SaveForecast";
		public static string sCap_LooseChanges = "LooseChanges";
		public static string sCap_QtrTotals = "QtrTotals";
		public static string sCap_SaveScenario = "SaveScenario";
		public static string sCap_NoChange = "NoChange";
		public static string sCap_ForecastCurrency = "ForecastCurrency";

		public static string sCap_AmPmForTask = "TaskOccursinPast";
		public static string sCap_AppOccursInPast = "AppointmentOccursinPast";

		public static string sCap_CreateCommSaveTmplt = "CreateCommunicationSaveTemplate"; 
		public static string sCap_CreateCommSaveDoc = "CreateCommunicationSaveDocument"; 
		public static string sCap_CreateComm = "CreateCommunication";
		
		public static string sCap_SendMergeDocTo  = "SendMergeDocTo";
		public static string sCap_UseLocalTemplate = "UseLocalTemplate";
		public static string sCap_MergeDoc = "MergedDocument";
		public static string sCap_PleaseWait = "PleaseWait";
		public static string sCap_SelectTmplt = "PleaseSelectATemplate";
		public static string sCap_EditLetter = "EditLetter";
		public static string sCap_DocUpLoaded = "Pleasewaitwhiledocumentisuploaded";
		
		public static string sCap_ObjectCreateFailed = "CreateofWord.Basicobjectfailed"; 
		
		public static string sCap_FileCopy = "FileCopytoDataUploaddir"; 
		public static string sCap_NoFileCopy = "NoFileCopy"; 
		public static string sCap_NoFileCopy2 = "NoFileCopy2"; 
		public static string sCap_NoFileCopy3 = "NoFileCopy3"; 
		
		public static string sCap_SelectMainEntity = "Selectmainentityforfield"; 
		public static string sCap_DoneSoFar = "donesofar"; 
		public static string sCap_Of = "of"; 
		public static string sCap_PreviewData = "Previewdata"; 

		public static string sCap_DeleteTablesToDeleteDBConncetion = "DeleteTablesToDeleteDBConncetion"; 
		public static string sCap_DeleteScreensListsToDeleteDBConncetion = "DeleteScreensListsToDeleteDBConncetion"; 
		
		public static string sFam_ConfirmMessage = "ConfirmMessages";
		
		public static string sCap_CompanyDeleted = "CompanyDeleted";
		public static string sCap_AddressDeleted = "AddressDeleted";
		public static string sCap_PersonDeleted = "PersonDeleted";
		public static string sCap_CommunicationDeleted = "CommunicationDeleted";
		public static string sCap_OpportunityDeleted = "OpportunityDeleted";
		public static string sCap_OpportunityItemDeleted = "OpportunityItemDeleted";
		public static string sCap_CaseDeleted = "CaseDeleted";
		public static string sCap_NoteDeleted = "NoteDeleted";
		public static string sCap_UserDeleted = "UserDeleted";
		public static string sCap_ChannelDeleted = "ChannelDeleted";
		public static string sCap_LockFreed = "LockFreed";
		public static string sCap_TranslationDeleted = "TranslationDeleted";
		public static string sCap_TeamMemberDeleted = "TeamMemberDeleted";
		public static string sCap_LibraryItemDeleted = "LibraryItemDeleted";
		public static string sCap_ProductDeleted = "ProductDeleted";
		public static string sCap_DataUploadConfigurationDeleted = "DataUploadConfigurationDeleted";
		public static string sCap_VisitorsDeleted = "VisitorsDeleted";
		public static string sCap_CurrencyDeleted = "CurrencyDeleted";
		
		public static string sCap_LeadDeleted = "LeadDeleted";
		
		public static string sCap_NoSecondEdit = "NoSecondEdit";
		public static string sCap_NoChartDefined = "NoChartDefined"; 
		public static string sCap_NoFieldsDefined = "NoFieldsDefined";
		public static string sCap_NoGroupsDefined = "NoGroupsDefined"; 
		public static string sCap_NoDetailsDefined = "NoDetailsDefined"; 
		public static string sCap_NoReportDefined = "NoReportDefined"; 
		public static string sCap_OnlyReportColumn = "OnlyReportColumn"; 
		public static string sCap_MissingReportName = "MissingReportName"; 
		public static string sCap_MissingReportSource = "MissingReportSource"; 
		public static string sCap_MissingReportColumn = "MissingReportColumn"; 
		public static string sCap_DupeReportColumn = "DupeReportColumn"; 
		public static string sCap_ReportColumnCross = "ReportColumnCross"; 
		public static string sCap_URLTooLong = "URLTooLong";
		public static string sCap_TooManySortColumns = "TooManySortColumns"; 
		public static string sCap_TooManyGroupColumns = "TooManyGroupColumns"; 
		public static string sCap_ColumnOrEntityNotSelected = "ColumnOrEntityNotSelected"; 
		
		public static string sFam_TablePrefixes = "TablePrefixes";
		
		public static string sFam_ReportListType = "ReportListType";
		
		public static string sCap_InRangeField = "InRangeField";
		public static string sCap_OutRangeField = "OutRangeField";
		public static string sCap_DatePartition = "DatePartition";
		public static string sCap_DatePartInvalid = "DatePartInvalid";
		public static string sCap_PartitionTotal = "PartitionTotal";
		public static string sCap_MissingStartDate = "MissingStartDate";
		public static string sCap_MissingEndDate = "MissingEndDate";
		public static string sCap_ReportInRangeSearch = "ReportInRangeSearch";
		public static string sCap_ReportRangeDupe = "ReportRangeDupe";
		public static string sCap_ItemsExisting = "ItemsExisting";
		
		public static string sCap_UsersInthisProfile = "Usersinthisprofile";
		public static string sCap_UsersWithoutProfile = "UsersWithoutProfile";
		public static string sCap_DeleteProfilefromTerritory = "DeleteProfilefromTerritory";
		public static string sCap_DeleteTerritoryFromProfile = "DeleteTerritoryFromProfile";
		public static string sCap_NewProfile = "NewProfile";
		public static string sCap_AddProfileToTerritory = "AddProfileToTerritory";
		public static string sCap_Userrightsfor = "Userrightsfor";
		public static string sCap_Profilerightsfor = "Profilerightsfor";
		public static string sFam_TerritoryProfiles = "TerrProfiles";
		
		public static string sCap_SelectDate = "SelectDate";
		public static string sCap_Unknown = "Unknown";
		public static string sCap_Succeeded = "Succeeded";
		public static string sCap_Cancelled = "Cancelled";
		public static string sCap_NotanAuthoriseduser = "NotanAuthoriseduser";
		public static string sCap_Failed = "Failed";
		public static string sCap_PasswordConfirmationIncorrect = "PasswordConfirmationIncorrect";
		public static string sCap_NewAndConfirmNoMatch = "NewAndConfirmNoMatch";
		public static string sCap_OldPassword = "PasswordOld";
		public static string sCap_Password = "Password";
		public static string sCap_PasswordConfirm = "PasswordConfirm";
		public static string sCap_last_run_date = "last_run_date";
		public static string sCap_last_run_outcome = "last_run_outcome"; 
		public static string sCap_FTPAddress = "FTPAddress";
		public static string sCap_FTPPort = "FTPPort";
		public static string sCap_FTPLogin = "FTPLogin"; 
		
		public static string sCap_InlineTranslationPopup = "InlineTranslation";
		
		public static string sCap_MailMergeStep1 = "MailMergeStep1";
		public static string sCap_MailMergeStep2 = "MailMergeStep2";
		public static string sCap_MailMergeStep3 = "MailMergeStep3";
		
		public static string sCap_PrimaryTables = "PrimaryTables";
		public static string sCap_OtherTables = "OtherTables";
		public static string sCap_SaveSearchAS = "SaveSearchAs";
		public static string sCap_SearchName = "SearchName";
		public static string sCap_SavedSearches = "SavedSearches";
		public static string sFam_SavedSearches = "SavedSearches";
		public static string sCap_DupeSearchName = "DupeSearchName";
		public static string sCap_MissingSearchName = "MissingSearchName";
		public static string sCap_AutoHyperlinking = "AutoHyperlinking";
		public static string sCap_UnDefined = "Undefined";
		public static string sCap_FilterList = "FilterList";
		public static string sCap_ChartGroupBy = "ChartGroupBy";
		public static string sCap_ChartMultiBar = "ChartMultiBar";
		public static string sFam_MatchRulesAllowed = "MatchRulesAllowed";

		public static string sCap_NoMobileLicense = "NoMobileLicense";

		public static string sCap_USessTimeOut = "USessTimeOut";
		public static string sCap_AlreadyLoggedOn = "AlreadyLoggedOn";
		public static string sCap_ForceDirFail = "ForceDirFail";
		public static string sCap_DBCSError = "DBCSError";

		public static string sCap_ComponentName = "ComponentName";
		public static string sCap_ExisitingComponent = "ExisitingComponent";
		public static string sCap_ComponentNotScripted = "ComponentNotScripted";
		public static string sCap_ComponentXDaysAgo = "ComponentXdaysAgo";
		public static string sCap_ScriptingCurrentComponent = "ScriptingCurrentComponent";

		public static string sCap_FailedToSaveSetup = "FailedToSaveSetup";
		public static string sCap_FailedToRemoveBlock = "FailedToRemoveBlock";
		public static string sCap_NoRemoveRights = "NoRemoveRights";
		public static string sCap_BlankFileNameUsed = "BlankFileNameUsed";
		public static string sCap_WasUsed = "WasUsed";
		public static string sCap_ErrorSavingEntryDetails = "ErrorSavingEntryDetails";
		public static string sCap_MaxIdMustBeValAboveMinId = "MaxIdMustBeValAboveMinId";
		public static string sCap_First = "First";
		public static string sCap_Prev = "Prev";
		public static string sCap_Next = "Next";
		public static string sCap_Last = "Last";
		public static string sCap_ChangeTranslation = "ChangeTranslation";
		public static string sCap_AddTranslation = "AddTranslation";
		public static string sCap_Code = "Code";
		public static string sCap_Selection = "Selection";
		public static string sCap_Remove = "Remove";
		public static string sCap_Add = "Add";

        public static string sCap_MaintainLookupSelections = "MaintainLookupSelections";
		public static string sCap_SystemDefaultDatabase = "SystemDefaultDatabase";
		public static string sCap_UploadingAttachedObject = "UploadingAttachedObject";
		public static string sCap_DownloadInProgress = "DownloadInProgress";
		public static string sCap_WaitTillDocUpLoaded = "WaitTillDocUpLoaded";

		public static string sCap_AssociatedRecurenceOccurs = "AssociatedRecurenceOccurs";
		public static string sCap_weekson = "week(s) on";
		public static string sCap_thefirst = "the first";
		public static string sCap_thesecond = "the second";
		public static string sCap_thethird = "the third";
		public static string sCap_thefourth = "the fourth";
		public static string sCap_thelast = "the last ";
		public static string sCap_effective = "effective";
		public static string sCap_until = "until";
		public static string sCap_from = "from";
		public static string sCap_at = "at";
		public static string sCap_hour = "hour(s)";
		public static string sCap_minutes = "minutes(s)";
		public static string sCap_between = "between";
		public static string sCap_AssociatedRecurrenceDeleted = "AssociatedRecurrenceDeleted";

		public static string sCap_to = "To";
		public static string sCap_cc = "CC";
		public static string sCap_bcc = "BCC";
		
		public static string sFam_WorkflowRule = "WorkflowRule";

		public static string sCap_SystemScreen = "SystemScreen";
		public static string sCap_InlineDevMode = "InlineDevMode";
		public static string sCap_EditSQLForTargetList = "EditSQLForTargetList";
		public static string sCap_SureYouWantToContinue = "SureYouWantToContinue";
		public static string sCap_SQL = "SQL";

		public static string sCap_DeleteThisTab = "DeleteThisTab";
		public static string sCap_DeleteThisScreen = "DeleteThisScreen";
		public static string sCap_DeleteThisGrid = "DeleteThisGrid";
		public static string sCap_DeleteThisItem = "DeleteThisItem";
		public static string sCap_ThisActionCannotBeUndone = "ThisActionCannotBeUndone";
		public static string sCap_MergeUsingStdTmplt = "MergeUsingStdTmplt";
		public static string sFam_RecentList = "RecentList";

		public static string sCap_MergeUsingGlobalTmplt = "MergeUsingGlobalTmplt";
		public static string sCap_ErrNoProfileFound = "UserProfileNotFound";
		public static string sCap_ErrInvalidUserId = "InvalidUserId";
		public static string sCap_ErrUserNotSolo = "UserNotEnabledForSolo";
		public static string sCap_ErrUserNotFound = "UserIdNotFound";
		public static string sCap_SelectUsrAgentandMatchDevice = "SelectUsrAgentandMatchDevice";
		public static string sCap_UserAgents = "UserAgents";
		public static string sCap_ViewUnassignedUsrAgents = "ViewUnassignedUsrAgents";
		public static string sCap_NewDevice = "NewDevice";
		public static string sCap_Nodevicesdefined = "Nodevicesdefined";
		public static string sCap_ScriptPreviewofWorkflow = "ScriptPreviewofWorkflow";
		public static string sCap_CurrRecordIsbeingEdited = "CurrRecordIsbeingEdited";
		public static string sCap_Percent = "Percent";
		public static string sCap_Communications = "Communications";
		public static string sCap_Responses = "Responses";
		public static string sCap_Opportunities = "Opportunities";
		public static string sCap_Deleteconnectionto = "Deleteconnectionto";
		
		public static string sFam_ReChBottomCaption = "ReChBottomCaption";
		public static string sFam_ReChLeftCaption = "ReChLeftCaption";
		public static string sCap_EditTemplateandContinue = "EditTemplateandContinue";

		public static string sCap_Pleaseselecttheendtime = "Pleaseselecttheendtime";
		public static string sCap_PleaseSelectColForFreeTime = "PleaseSelectColForFreeTime";
		public static string sCap_PleaseSelectBlockForFreeTime = "PleaseSelectBlockForFreeTime";
		
		public static string sFam_DynamicData = "DynamicData";
		public static string sCap_DynamicData = "DynamicDataTree";
		public static string sCap_DynamicDataGroup = "DynamicDataGroup";
		public static string sCap_DynamicDataAdmin = "DynamicDataEPs";

		public static string sCap_DynamicDataLists = "DynamicDataLists";
		public static string sCap_DDErrLineTooLong = "DDLineTooLong";
		public static string sCap_DDCategoryName = "DDCatName";
		public static string sCap_DDMultipleEntry = "DDMultipleEntry";
		public static string sCap_DDErrCatNotDeactive = "DDCatNotDeactivated."; 
		public static string sCap_DDErrNoNameEntered = "DDErrNoCatName";
		public static string sCap_DDErrNoMetaData = "DDErrNoMetaData";
		public static string sCap_DDErrNoKidsAllowed = "DDNotKidsAllowed";
				
		public static string sFam_DynamicDataCats = "DynamicDataCats";
		public static string sFam_DynamicDataFields = "DynamicDataFields";
		public static string sFam_DynamicDataEntryName = "DynamicDataEntryNames";
		public static string sCap_DDPathDivider = "/";
		
		public static string sCap_GeneralEntryPoints = "General Blocks";
		public static string sCap_DeleteEntryPointSure = "DeleteEntryPointSure";
		public static string sCap_EntryPointNameRequired = "EntryPointNameRequired";
		public static string sCap_EntryPointCategoryRequired = "EntryPointCategoryRequired";
		public static string sCap_NoDelete = "NoDelete";
		public static string sCap_NoMoveMultiple = "NoMoveMultiple";
		public static string sCap_NoMoveMultipleItem = "NoMoveMultipleItem";
		public static string sCap_SureFieldUpdate = "SureFieldUpdate";
		public static string sCap_CallHandlingEntryPoints = "Call Handling Blocks";
		public static string sCap_HardCodedEntryPoints = "Activity Blocks";
					
		public static string sCap_DDBlankField = "Blank";
		public static string sCap_DDLabelField = "Label";
		
		public static string sCap_HiddenFieldLabel = "Any";
		public static string sCap_HiddenFieldPresent = "Present";
		
		public static string sCap_NoCompanyRelationShips = "NoCompanyRelationships";
		public static string sCap_NoMatchRules = "NoMatchRules";
		public static string sCap_MatchRulesError = "MatchRulesError";
		public static string sCap_NoParameterInfo = "NoParameterInfo";
		public static string sCap_NotScripted = "NotScripted";
		public static string sCap_ErrTempTable = "ErrTempTable";
		
		public static string sCap_NoDD = "DDNoDDYet";
		public static string sCap_BasedUpon =  "Based Upon";

		public static string sFam_DDCatTypes = "DDCatTypesList";
		public static string sCap_DDCategoryType = "DDCatType";
		public static string sCap_NameColumn = "NameColumn";
		public static string sCap_IdColumn = "IdColumn";
		
        public static string sCap_SummaryPage = "SummaryPage";
		public static string sCap_Attachments = "Attachments";
		
		public static string sCap_Inlines = "InlineImages";
		public static string sCap_EmailAttachment = "EmailAttachment";
		public static string sCap_UploadAttachment = "UploadAttachment";
		public static string sCap_RemoveAttachment = "RemoveAttachment";
		public static string sCap_EmailInline = "EmailInline";
		public static string sCap_UploadInline = "UploadInline";
		public static string sCap_RemoveInline = "RemoveInline";
		public static string sCap_CloseWindow = "CloseWindow";
		public static string sCap_AddAttachments = "AddAttachments";
		public static string sCap_AddAttachment = "AddAttachment";
		public static string sCap_AddAttachmentExplain = "AddAttachmentExplain";
		public static string sCap_AddGlobalAttachExplain = "AddGlobalAttachExplain";
		public static string sCap_AddInlineImages = "AddInlineImages";
		public static string sCap_AddHTMLSource = "AddHTMLSource";
		public static string sCap_AttachmentNotFound = "AttachmentNotFound";
		public static string sFam_EmailFrom = "EmailFrom";
		public static string sCap_EmailFrom = "From";
		public static string sFam_EmailReplyTo = "ReplyTo";
		public static string sCap_EmailReplyTo = "ReplyTo";
		public static string sCap_HTMLSource = "HTMLSource";
		public static string sCap_RemoveHTMLSource = "RemoveHTMLSource";
		public static string sCap_UploadHTMLSource = "UploadHTMLSource";
		public static string sCap_NewMail = "NewMail";
		public static string sCap_RetrievePrevEmail = "Retrieveprevemail";
		public static string sCap_SystemDefault = "SystemDefault";
		public static string sCap_ContactsProcessed = "ContactsProcessed";
		public static string sCap_SendingEmails = "SendingEmails";
		public static string sCap_ContinueEmail = "ContinueEmail";
		public static string sCap_ValidatingEmails = "ValidatingEmails";
		public static string sCap_ConfirmEmails = "ConfirmEmails";
		public static string sCap_NoMailsSent = "NoMailsSent";
		public static string sCap_ContinueEmailError = "ContinueEmailError";
		public static string sCap_SendingEmailError = "SendingEmailError";
		public static string sCap_InvalidCharacter = "InvalidCharacter";

		public static string sCap_SubChangePassword = "SubChangePassword";
		public static string sCap_SubNoPassword = "SubNoPassword";
		public static string sCap_SubWrongPassword = "SubWrongPassword";

		public static string sCap_UserProfile = "OfflineProfile";
		public static string sCap_NoUserEdit = "NoUserEdit";
		public static string sCap_ThresholdInvalid = "ThresholdInvalid";
		public static string sCap_SoloMachineInUse = "SoloMachineInUse";
		public static string sCap_MaxSoloLIcenses = "MaxSoloLicenses";
		public static string sCap_SoloClientAdmin = "SoloClientAdmin";
		public static string sCap_CannotConnectReg = "CannotConnectReg";
		public static string sCap_CannotOpenKey = "CannotOpenKey";
		public static string sCap_BigWaitForPub = "BigWaitForPub";

		public static string sCap_SoloUsersList = "SoloUsersList";
		public static string sCap_DeviceUsersList = "DeviceUsersList";
		public static string sCap_InvalidTerritorys = "InvalidTerritories";
		public static string sCap_NoSnapshot = "NoSnapshot";

		public static string sCap_AddProfile = "AddProfile";
		public static string sCap_UnableToConnectToDB = "UnableToConnectToDB";

		public static string sCap_LoginFailedForUser = "Login failed for user";
		public static string sCap_InfoForAccTeamOnly = "InfoForAccTeamOnly";
		public static string sCap_OnlineOnly = "OnlineOnly";
		public static string sCap_AdvancedFilter = "AdvancedFilter";
		public static string sCap_MainOptions = "MainOptions";
		public static string sCap_InstallOfflineClient = "InstallOfflineClient";
		public static string sCap_DeleteThisScript = "DeleteThisScript";
		public static string sCap_DeleteThisPage = "DeleteThisPage";
		public static string sCap_OrderMustBeNumber = "Ordermustbenumber";
		public static string sCap_IntervalMustBeNumber = "IntervalMustBeNumber";
		public static string sCap_IntervalNotAllowed = "IntervalNotAllowed";
		public static string sCap_MoreRecords = "TooManyRecords";
		public static string sCap_ValidValue = "Enter Valid Value";

		public static string sCap_SearchSQL = "Search SQL";
		public static string sCap_InvalidSearchSql = "Invalid Search SQL";
		public static string sCap_FillInForecastCurencies = "Please Select a ForeCast Currency";

		public static string sCap_viewnotavailable = "viewnotavailable";
		public static string sCap_ScriptFinished = "ScriptFinished";
		public static string sCap_ScriptError = "Error";
		public static string sCap_ScriptErrorStr = "ScriptResult";
		
		public static string sCap_ViewName = "ViewName";
		public static string sCap_ViewEdit = "ViewEdit";
		public static string sCap_ViewDelete = "ViewDelete";
		public static string sCap_ViewExists = "ViewExists";
		public static string sCap_ViewNamesMismatch = "ViewNamesMismatch";
		public static string sCap_ViewNameTooLong = "ViewNameTooLong";
		public static string sCap_MissingTargetIDField = "MissingTargetIDField";
		public static string sFam_TargetViews = "TargetViews";
		public static string sCap_ViewInUse = "ViewInUse";
		public static string sCap_CoreView = "CoreView";
		public static string sCap_SystemView = "SystemView";
		public static string sCap_UserView = "UserView";
		public static string sCap_AdminCannotMakeSuperAdmins = "AdminCannotMakeSuperAdmins";
		
		public static string sFam_User_Per_InfoAdmin = "User_Per_InfoAdmin";
		public static string sCap_SelectFromMapping = "SelectFromMapping";
				
		public static string sCap_BusinessCalendar = "BusinessCalendar";
		public static string sCap_HolidaySet = "HolidaySet";
		public static string sCap_AvailableBusiCal = "AvailableBusiCal";
		public static string sFam_BusinessCalendar = "BusinessCalendar";
		public static string sFam_BusinessCalendar2 = "BusinessCalendar2";
		public static string sCap_WeekDay = "WeekDay";
		public static string sCap_DayStartTime = "DayStartTime";
		public static string sCap_DayEndTime = "DayEndTime";
		public static string sCap_TotalWorkingHrs = "TotalWorkingHrs";
		public static string sCap_DeleteBusinessCalendar = "DeleteBusinessCalendar";
		public static string sCap_CalNotBlank = "CalNotBlank";
		public static string sCap_TotWkHrsNotBlank = "TotWkHrsNotBlank";

		public static string sCap_AvailableHolidaySet = "AvailableHolidaySet";
		public static string sFam_HolidaySet = "HolidaySet";
		public static string sFam_HolidaySet2 = "HolidaySet2";
		public static string sCap_DeleteHolidaySet = "DeleteHolidaySet";
		public static string sCap_Year = "Year";
		public static string sCap_HolidayName = "HolidayName";
		public static string sCap_HolidayDate = "HolidayDate";
		public static string sCap_HolidayYearNotBlank = "HolidayYearNotBlank";
		public static string sCap_HolidayNameNotBlank = "HolidayNameNotBlank";
		public static string sFam_YearName = "YearName";
		public static string sCap_BlankHolidayITems = "BlankHolidayITems";
		public static string sCap_SelectedHolidaySet = "ExistingHolidays";
		public static string sCap_AddHolidaySet = "AddNewHoliday";
		public static string sCap_StartGreaterThanEnd = "StartGreaterThanEnd";
		public static string sCap_CustomiseFields = "CustomiseFields";
		public static string sCap_CustomiseScreens = "CustomiseScreens";
		public static string sCap_CustomiseLists = "CustomiseLists";
		public static string sCap_CustomiseTabs = "CustomiseTabs";
		public static string sCap_CustomiseBlocks = "CustomiseBlocks";
		public static string sCap_CustomiseTableScripts= "CustomiseTableScripts";
		public static string sCap_CustomiseTables = "CustomiseTables";
		
		public static string sCap_CustomiseViews = "CustomiseViews";
		
		public static string sCap_ChangesSaved = "ChangesSaved";
		public static string sCap_DeleteEMServiceSure = "DeleteEMServiceSure";
		public static string sCap_DeleteEMReplyToSure = "DeleteEMReplyToSure";
		
		public static string sCap_DeleteRuleSure = "DeleteRuleSure";

		public static string sCap_TabNewSolution = "NewSolution";
		public static string sCap_EnterValidHolidayYear = "EnterValidHolidayYear";
		public static string sCap_InvalidHolidayYearValue = "InvalidHolidayYearValue";

		public static string sCap_SelectSolution = "SelectSolution";
		public static string sCap_SelectCase = "SelectCase";
		public static string sCap_Rule1 = "Rule1";
		public static string sCap_Rule2 = "Rule2";
		public static string sCap_Rule3 = "Rule3";
		public static string sCap_LinkSolution = "LinkSolution";
		public static string sCap_LinkCase = "LinkCase";
		public static string sCap_TabProgressSolution = "ProgressSolution";
		public static string sCap_CreateSoln = "CreateSolution";
		public static string sCap_MapFields = "MapFields";
		public static string sCap_SourceTable = "SourceTable";
		public static string sCap_DestTable = "DestinationTable";
		public static string sCap_Solutions = "Solutions";
		public static string sCap_Solution = "Solution";
		public static string sCap_Fields = "Fields";
		public static string sCap_PleaseSelectSourceField = "PleaseSelectSourceField";
		public static string sCap_PleaseSelectDestField = "PleaseSelectDestField";
		public static string sCap_Contains = "Contains";
		public static string sCap_Exact = "Exact";
		public static string sCap_ButtonDeleteSelectedLink = "DeleteSelectedLink";

		public static string sCap_SelectTargetList = "SelectTargetList";
		public static string sCap_TargetListTab = "TargetListTab";
		public static string sCap_MissingTargetCategory = "MissingTargetCategory";
		public static string sCap_MissingTargetName = "MissingTargetName";
		public static string sCap_MissingTargetSource = "MissingTargetSource";
		public static string sCap_MissingTargetColumn = "MissingTargetColumn";
		public static string sCap_AddTargetCol = "AddTargetCol";
		public static string sCap_AddDynamicData = "AddDynamicData";
		public static string sCap_ButtonExcludeAll = "ExcludeAll";
		public static string sCap_GotoPage = "GotoPage";
		public static string sCap_TargetContents = "TargetContents";
		public static string sCap_Advanced = "Advanced";
		public static string sCap_TargetSQL = "TargetSQL";
		public static string sCap_InvalidAdvancedSql = "NotValidAdvancedSql";
		public static string sCap_TargetListEmpty = "TargetListEmpty";
		public static string sCap_Excluded = "Excluded";
		public static string sCap_SendEmailOneEach = "OneEach";
		public static string sCap_SendEmailAllSame = "AllSame";
		public static string sCap_BodyTypeHTML = "BodyTypeHTML";
		public static string sCap_BodyTypeText = "BodyTypeText";
		public static string sCap_TargetListSaved = "TargetListSaved";
		public static string sCap_ButtonSaveAs = "SaveAs";
		public static string sCap_ButtonRefresh = "Refresh";
		public static string sCap_NotValidInteger = "NotValidInteger";
		public static string sCap_TargetNameExists = "TargetNameExists";
		public static string sCap_ButtonTargetListUpgrade = "TargetListUpgrade";
		public static string sCap_OnlyTargetColumn = "OnlyTargetColumn";
		public static string sCap_EmailAddressesOnly = "EmailAddressesOnly";
		
		public static string sCap_NewSavedSearch = "NewSavedSearch";
		public static string sCap_DeleteSavedSearch = "DeleteSavedSearch";
		public static string sCap_NoSavedSearches = "NoSavedSearches";
		public static string sCap_UpdateSavedSearch = "UpdateSavedSearch";
		public static string sCap_SavedSearchUpdated = "SavedSearchUpdated";
		public static string sCap_SavedSearchExists = "SavedSearchExists";
		public static string sCap_CSVExport = "CSVExport";
		public static string sCap_TextExport = "TextExport";
		public static string sCap_SaveSearch = "SaveSearch";
		public static string sCap_UpdateSearch = "UpdateSearch";
		public static string sCap_TabExportSavedSearch = "ExportSavedSearch";
		public static string sCap_AddToProfile = "AddtoProfile";
		public static string sCap_RemoveFromProfile = "RemoveFromProfile";
		public static string sCap_StartTimeField = "StartTimeField";
		public static string sCap_EndTimeField = "EndTimeField";
		public static string sCap_IncludeInSolnSearch = "IncludeInSolnSearch";

		public static string sCap_FieldAlreadyMapped = "Is Already Mapped To"; 

		public static string sFam_TimePeriods = "TimePeriods";
		public static string sCap_Hours = "Hours";
		public static string sCap_Minute = "Minutes";
		
		public static string sFam_SLANames = "slanames";
		public static string sFam_BizCalendar = "BizCalendar";
		public static string sFam_HolidaysSet = "HolidaysSet";
		public static string sFam_Email = "email";
		
		public static string sCap_SetAsDefault = "SetAsDefault";
		public static string sCap_AlreadySetDefault = "AlreadySetDefault";
		public static string sCap_SelectCaseWorkflow = "SelectCaseWorkflow";
		public static string sCap_SelectOppoWorkflow = "SelectOpportunityWorkflow";
		public static string sCap_SelectLeadWorkflow = "SelectLeadWorkflow";
		public static string sCap_SelectSolnWorkflow = "SelectSolutionWorkflow";
		public static string sCap_Clone = "Clone";
		public static string sCap_HolidaySetCloned = "HolidaySetCloned";
		
		public static string sCap_TabLeadCommunication = "LeadDetails";
		public static string sCap_RequiredCaptionIndicator = "RequiredCaptionIndicator";
		public static string sCap_RequiredFieldIndicator = "RequiredFieldIndicator";
        public static string sCap_ValidStartEndTimes = "ValidStartEndTimes";
		public static string sCap_ValidTotWorkHrs = "ValidTotWorkHrs";
		public static string sCap_BlankBizCal = "BlankBizCal";
		public static string sCap_UpdateSLARecords = "UpdateSLARecords";
		public static string sCap_ThisActionTakesTime = "ThisActionTakesTime";
		public static string sCap_UpdatedSLARecords = "UpdatedSLARecords";
		public static string sCap_OverBeforeStarts = "EndDateBEforeStartDate";

		public static string sFam_SystemLoggingLevels = "SystemLoggingLevels";
		public static string sFam_SQLLoggingLevels = "SQLLoggingLevels";
		public static string sFam_ReplicationLoggingLevels = "ReplicationLoggingLevels";
		public static string sFam_SLASample = "slasample";
		public static string sCap_InvalidServerNameCannotConnect = "InvalidServerNameCannotConnect";
		public static string sCap_InvalidDTLSServerNameCannotConnect = "InvalidDTLSServerNameCannotConnect";
		public static string sCap_RefreshMetadata = "RefreshMetadata";
		public static string sCap_InvalidDate = "InvalidDate";

		public static string sCap_UpdateLeadRecords = "UpdateLeadRecords";
		public static string sCap_UpdateOppoRecords = "UpdateOppoRecords";
		public static string sCap_UpdatedLeadRecords = "UpdatedLeadRecords";
		public static string sCap_UpdatedOppoRecords = "UpdatedOppoRecords";
		public static string sCap_BizCalendarUsed = "BizCalendarUsed";

		public static string sCap_NoImpersonationSettings = "NoImpersonationSettings";
		public static string sCap_DuplicateMailBox = "DuplicateMailBox";
		public static string sCap_SelectSearchEntity = "SelectSearchEntity";
		public static string sCap_SelfServiceDetails = "SelfServiceDetails";
		public static string sCap_History = "History";
		public static string sCap_AdminExtra = "AdminExtra";
		public static string sCap_IndividualNotes = "IndividualNotes";
		public static string sCap_MergePerson = "MergePerson";
		public static string sCap_MergeCompany = "MergeCompany";
		public static string sCap_AddContact = "AddContact";
		public static string sCap_RemoveContact = "RemoveContact";
		public static string sCap_ButtonAddMyContact = "AddMyContactButton";
		public static string sCap_ButtonRemoveContact = "RemoveContactButton";
		public static string sCap_Back = "Back";
		public static string sCap_RemoveAllContacts = "RemoveAllContacts";
		public static string sCap_ContactActions = "ContactActions";
		public static string sFam_CommLinkStatus = "cmli_status";
		public static string sCap_OutLookResponse = "OutLookResponse";
		public static string sCap_RecordDeleted = "RecordNotFoundOrDeleted";
		public static string sCap_ClickAddBtnForAddingTask = "ClickAddBtnForAddingTask";
		public static string sCap_QuickAddTask = "AddTask";
		public static string sCap_CannotAddBlankTask = "CannotAddBlankTask";
		public static string sCap_Forward = "Forward";
		public static string sCap_ClearDetails = "ClearDetails";
		public static string sCap_NoDetailsSelected = "NoDetailsSelected";
		public static string sCap_DeleteSelectedDetails = "DeleteSelectedDetails";
		public static string sFam_CTICaption = "CTICaption";
		public static string sCap_Answer = "Answer";
		public static string sCap_Hangup = "Hangup";
		public static string sCap_Hold = "Hold";
		public static string sCap_Unhold = "Unhold";
		public static string sCap_Transfer = "Transfer";
		public static string sCap_Consult = "Consult";
		public static string sCap_Complete = "Complete";
		public static string sCap_ActiveCall = "ActiveCall";
		public static string sCap_EnterNumber = "EnterNumber";
		public static string sCap_CallerUnknown = "CallerUnknown";
		public static string sCap_PhoneNumber = "PhoneNumber";
		public static string sCap_CallRecipients = "CallRecipients";
		public static string sCap_BtnAdvanced = "BtnAdvanced";
		public static string sCap_DeleteSelectedContacts = "DeleteSelectedContacts";
		public static string sCap_TaskOptions = "TaskOptions";
		public static string sCap_ShowCTIBar = "showctibar";
		public static string sCap_HideCTIBar = "hidectibar";
		public static string sCap_NoNumberSupplied = "NoNumberSupplied";
		public static string sFam_UserCustomizeTabs = "UserCustomizeTabs";
		public static string sCap_InstallOutlookPlugin = "InstallOutlookPlugin";
		public static string sCap_ReInstallOutlookPlugin = "ReinstallOutlookPlugin";
		public static string sCap_OutlookFileEmailFailed = "OutlookFileEmailFailed";
		public static string sCap_OutlookFileEmailSuccess = "OutlookFileEmailSuccess";
		public static string sCap_OutlookFileEmailDate = "FileEmailDate";
		public static string sCap_FileitAllMessagesToBeAttached = "FileitAllMessagesToBeAttached";
		public static string sCap_EmailDetails = "EmailDetails";
		public static string sCap_XEmailsToFile = "XEmailsToFile";
		public static string sCap_EmailSubject = "EmailSubject";
		public static string sCap_EmailAddress = "EmailAddress";
		public static string sCap_EmailBody = "EmailBody";
		public static string sCap_FileByDT = "FileByDT";
		public static string sCap_AddCompPersonContacts = "AddCompPersonContacts";
		public static string sCap_AddCompanyContacts = "AddCompanyContacts";
		public static string sCap_AddCommContacts = "AddCommContacts";
		public static string sCap_AddOppoContacts = "AddOppoContacts";
		public static string sCap_AddCaseContacts = "AddCaseContacts";
		public static string sCap_SelectAll = "SelectAll";
		public static string sCap_UnSelectAll = "UnSelectAll";
		public static string sCap_StartDateGreaterThanDueDate = "StartDateGreaterThanDueDate";
		public static string sCap_DueDateLessThanStartDate = "DueDateLessThanStartDate";
		public static string sCap_NoContactsSelected = "NoContactsSelected";
		public static string sCap_Continue = "Continue";
		public static string sCap_AddRefreshcontacts = "AddRefreshcontacts";
		public static string sCap_ClickAddBtnForAddingAppointment = "ClickAddBtnForAddingAppointment";
		public static string sCap_CannotAddBlankAppointment = "CannotAddBlankAppointment";
		public static string sCap_ViewBy = "ViewBy";
		public static string sCap_ShowOverdue = "ShowOverdue";
		public static string sCap_QuickAddApptmnt = "QuickAddApptmnt";
		public static string sCap_EnterValidDates = "EnterValidDates";
		public static string sFam_DiaryTime = "DiaryTime";
		public static string sCap_TabNewAppointment = "NewAppointment";
		public static string sCap_TabNewTask = "NewTask";
		public static string sFam_EMPollMins = "EMPollMins";

		public static string sFam_LineItem = "LineItem";
		public static string sCap_LineItemTab = "LineItem";

		public static string sCap_GenLineItemDelete  = "DeleteLineItem";
		public static string sCap_LineItemDeleted  = "LineItemDeleted";
		public static string sCap_GenLineItemChange  = "LineItemChange";
		public static string sFam_OEAdmin = "OEAdmin";
		public static string sFam_OEMethodShort  = "OEMethodShort";
		public static string sFam_OEMethodLong = "OEMethodLong";
		public static string sCap_OppoItems = "OppoItems";
		public static string sCap_QuotesOrders = "QuotesOrders";
		public static string sFam_QuoteOrderFormat = "QuoteOrderFormat";
		public static string sFam_QuoteExpirations = "QuoteExpirations";
		public static string sCap_RecurringCommunicationSave = "RecurringCommunicationSave";
		public static string sCap_RecurringCommunicationDelete = "RecurringCommunicationDelete";
		public static string sCap_SingleCommunication = "SingleCommunication";
		public static string sCap_CommunicationSeries = "CommunicationSeries";
		
		public static string sCap_EmailIn = "EmailIn";
		public static string sCap_EmailOut = "EmailOut";

		public static string sFam_OutlookPluginTranslations = "OutlookPlugin";
		
		public static string sCap_AttachGlobalDocHdr = "AttachGlobalDocHdr";
		public static string sCap_Attach = "Attach";
		public static string sCap_HolidaySetSaved = "HolidaySetSaved";
		public static string sCap_BusinessCalendarTab = "BusinessCalendarTab";
		public static string sCap_HolidaySetTab = "HolidaySetTab";
		public static string sCap_NoPersonSelected = "NoPersonSelected";
		public static string sCap_AllTeams = "AllTeams";
		public static string sCap_TooManyRecords = "TooManyRecords";
		public static string sCap_NoAssocTabGroup = "NoAssocTabGroup";
		public static string sCap_ExceededMaxViewFields = "ExceededMaxViewFields";
		
		public static string sCap_ButtonRefreshMetaData = "ButtonRefreshMetaData";
		public static string sCap_RefreshExecuted = "RefreshExecuted";
		public static string sCap_ConfirmRefreshAll = "ConfirmRefreshAll";
		public static string sCap_NoRefreshOptions = "NoRefreshOptions";
		public static string sCap_CalPrintTitle = "CalPrintTitle";
		public static string sCap_MeetingWith = "Meetingwith";
		public static string sCap_OtherUsers = "OtherUsers";
		public static string sCap_Meeting = "Meeting";
		public static string sCap_SaveAndNew = "SaveAndNew";

		public static string sCap_Notifications = "Notifications";
		public static string sCap_Enabled = "Enabled";
		public static string sCap_AndOR = "AndOR";
		public static string sCap_NotifyName = "NotifyName";
		public static string sCap_Condition = "Condition";
		public static string sCap_NotifyField = "NotifyField";
		public static string sCap_ChooseField = "ChooseFldNotification";
		public static string sCap_FieldChooser = "FieldChooser";
		public static string sCap_OnScreenNotifications = "OnScreenNotifications";
		public static string sCap_OnScreenNotify = "OnScreenNotify";
		public static string sCap_Notification = "Notification";
		public static string sCap_AssignedTo = "AssignedTo";
		public static string sCap_CreatedBy = "CreatedBy";
		public static string sCap_AccountManager = "AccountManager";
		public static string sCap_ForecastReportsTo = "ForecastReportsTo";
		public static string sCap_CustomerContact = "CustomerContact";
		public static string sCap_NotificationMessage = "NotificationMessage";
		public static string sCap_EmailNotifications = "EmailNotifications";
		
		public static string sCap_EmailNotify = "EmailNotify";
		public static string sCap_ConfigLogging = "ConfigLogging";

        public static string sCap_ConfigCurrency = "ConfigCurrency";

		public static string sCap_ConfigWebLead = "ConfigWebLead";
		public static string sCap_WebLeadHtml = "WebLeadHtml";
		public static string sCap_NoHttpInUrl = "NoHttpInUrl";
        public static string sCap_ChooseEmailField = "ChooseEmailField";
        public static string sCap_UserTemplates = "User Templates";
        public static string sCap_TabUserTemplateDetails = "User Template Details";
        public static string sCap_Templates = "Templates";
        public static string sCap_NotNumeric = "InvalidNumericValue";
		public static string sCap_SysAction = "SystemAction";
		
		public static string sFam_Notifications = "ENotifications";
		public static string sCap_ButtonOnScreenNotify = "New OnScreen Notification";
		public static string sCap_ButtonEmailNotify = "New Email Notify";
		public static string sCap_DeleteNotification = "DeleteNotification";
		public static string sCap_NotifyUserBlank = "NotifyUserBlank";
		
		public static string sCap_AddCondition = "AddCondition";
		public static string sCap_NotifyNameBlank = "NotifyNameBlank";
		
		public static string sCap_ExcelNotInstalled = "ExcelNotInstalled";
		public static string sCap_CantUploadExcelToHosting = "CantUploadExcelToHosting";
		public static string sCap_selLogFiles = "selLogFiles";
		public static string sCap_ButtonMMLogList = "ButtonMMLogList";
		public static string sCap_TabMMLogs = "TabMMLogs";
		public static string sCap_MMLogDate = "MMLogDate";
		public static string sCap_MMLogSize = "MMLogSize";
		public static string sCap_MMLogView = "MMLogView";
		public static string sCap_MMLogDelete = "MMLogDelete";
		public static string sCap_MMDeleteThisLogFile = "MMDeleteThisLogFile";
		
		public static string sCap_TabEmailStatus = "TabEmailStatus";
		public static string sCap_MMServiceStatus = "MMServiceStatus";
		public static string sCap_Running = "Running";
		public static string sCap_Stopped = "Stopped";
		public static string sCap_NoOfOutboundMails = "NoOfOutboundMails";
		public static string sCap_NoOfBadMails = "NoOfBadMails";

		public static string sCap_CompanyRecordLocked = "CompanyRecordLocked";
		public static string sCap_PersonRecordLocked = "PersonRecordLocked";
		
		public static string sCap_DeletePublicSavedSearch = "DeletePublicSavedSearch";
		public static string sCap_DeletePrivateSavedSearch = "DeletePrivateSavedSearch";

		public static string sCap_UpdateStatisticsError = "UpdateStatisticsError";

		public static string sCap_AllUserActivity = "AllUserActivity";
		public static string sCap_AllUserActivitySummary = "AllUserActivitySummary";
		public static string sCap_CurrentUserActivity = "CurrentUserActivity";
		public static string sCap_UserInactivity = "UserInactivity";
		public static string sCap_UnlockUser = "UnlockUser";
		public static string sCap_UserUnlocked = "UserUnlocked";
		public static string sCap_NoMassEmailOnDemoHosting = "NoMassEmailOnDemoHosting";
		public static string sCap_Subscribe = "Subscribe";
		public static string sCap_MoreUsers = "MoreUsers";
		public static string sCap_CantDeleteSystemHelp = "CantDeleteSystemHelp";
		public static string sCap_NewRepCategory = "NewRepCat";
		public static string sCap_NewRepCatName = "NewRepCatName";
		public static string sCap_NewRepCatDesc = "NewRepCatDesc";
		public static string sCap_ErrDuplicateCat = "DupNewRepCat";
		public static string sCap_ErrBlankCat = "BlankCat";
		public static string sCap_LinkedReportsWarning = "LinkedReportsWarning";
		public static string sCap_NewReport = "NewReport";
		public static string sCap_ReportsTab = "ReportsTabGroup";

		public static string sCap_MyReports= "MyReports";

		public static string sCap_EditSummaryContent = "EditSummaryContent";
		public static string sCap_LangName = "LangName";
		public static string sCap_LangCode = "LangCode";
		public static string sCap_LangCaption = "LangCaption";

		
		public static string sCap_UserPreferences = "UserPreferences";
		public static string sCap_UsersScreenStep1 = "UsersScreenStep1";
		public static string sCap_UsersTemplateScreenStep1 = "UsersTemplateScreenStep1";
		public static string sCap_UsersScreenStep2 = "UsersScreenStep2";
		public static string sCap_UsersTemplateScreenStep2 = "UsersTemplateScreenStep2";
		public static string sCap_UsersScreenStep3 = "UsersScreenStep3";
		public static string sCap_UsersTemplateScreenStep3 = "UsersTemplateScreenStep3";
		public static string sCap_BadMailAddress = "BadMailAddress";
		public static string sCap_BadMailAddSave = "BadMailAddSave";
		public static string sCap_More = "More";

		public static string sCap_ValueNotNegative = "ValueNotNegative";
		public static string sCap_ValueTooLarge = "ValueTooLarge";
		public static string sCap_ComplexPasswordShort = "ComplexPasswordShort";
		public static string sCap_PwdAlphaNumericStart = "PwdAlphaNumericStart";
		public static string sCap_UserTemplateCreation = "UserTemplateCreation";
		public static string sCap_UsersDefaultEmailAddress = "UsersDefaultEmailAddress";
		public static string sCap_ColumnsTooNarrow = "ColumnsTooNarrow";
		public static string sCap_ThousSepEqualsDecimal = "ThousSepEqualsDecimal";
		public static string sCap_GreaterthanMaxLimit = "GreaterthanMaxLimit";

		public static string sCap_CrystalFolderNotCreated = "CrystalFolderNotCreated";
		public static string sCap_RepCatIllegalFolderChars = "RepCatIllegalFolderChars";
		public static string sCap_ResetInvalidValue = "ResetInvalidValue";

		public static string sCap_HaveSentEmails = "HaveSentEmails";
		public static string sCap_HaveSentDedupedEmails = "HaveSentDedupedEmails";

		public static string sFam_FieldSecurity = "FieldSecurity";
        public static string sCap_FieldSecurity = "FieldSecurity";
		public static string sCap_SecurityType = "SecurityType";
		public static string sCap_ModificationDate = "ModificationDate";
		public static string sCap_ReadAccess = "ReadAccess";
		public static string sCap_WriteAccess = "WriteAccess";
		public static string sCap_Allow = "Allow";
		public static string sCap_Deny = "Deny";
		public static string sCap_ModifySecurity = "ModifySecurity";
		public static string sCap_NewSecurity = "NewSecurity";
		public static string sCap_SelectSecurityType = "SelectSecurityType";
        public static string sCap_SecurityUser = "SecurityUser";
        public static string sCap_SecurityTeam = "SecurityTeam";
        public static string sCap_Everyone = "Everyone";
        public static string sCap_ErrSecTypeExists = "ErrSecTypeExists";
        public static string sCap_DeleteFieldSec = "DeleteFieldSec";

		public static string sCap_Users = "User";
		public static string sCap_Teams = "Team";
		public static string sCap_People = "People";
		public static string sCap_Companies = "Companies";
		public static string sCap_ButtonReassign = "Reassign";
		public static string sCap_ButtonReassignDisable = "ReassignDisable";
		public static string sCap_ButtonDisable = "Disable";
		public static string sCap_ButtonEnable = "Enable";
		public static string sCap_TabReassignUser = "ReassignUser";
		public static string sCap_TabReassignDisableUser = "DisableUserReassign";
		public static string sCap_TabReassignSelectUser = "UserGroupAssignTo";
		public static string sCap_TabReassignCompanyPeople = "ReassignCompanyPeople";
		public static string sCap_TabReassignRecordType = "ReassignTypes";
		public static string sCap_AssignCompany = "AssignSingleUser";
		public static string sCap_AppropriateSecurityRights = "AppropriateRights";
		public static string sCap_UserTeamRequiredError = "UserTeamRequired";
		public static string sCap_TabReassignSummary = "UpdateSummary";
		public static string sCap_TableName = "TableName";
		public static string sCap_NumberOfRecords = "NumberOfRecords";
		
		
		public static string sFam_GroupError = "GroupError";
		public static string sFam_Groups = "Groups";
		
		public static string sCap_NewGroup = "NewGroup";
		public static string sCap_AddToGroupMethod = "AddToGroupMethod";
		public static string sCap_Groups = "Groups";
		public static string sCap_MissingGroupType = "MissingGroupType";
		public static string sCap_MissingGroupEntity = "MissingGroupEntity";
		public static string sCap_OnlyFixedSaveAllowed = "OnlyFixedSaveAllowed";
		public static string sCap_SaveEmptyFixedGroup = "SaveEmptyFixedGroup";
		
		public static string sCap_ButtonAddGrpRecs = "AddGrpRecs";
		public static string sCap_FixedGroup = "GroupTypeFixed";
		public static string sCap_DynamicGroup = "GroupTypeDynamic";
		public static string sCap_AddRecToGroup  = "AddRecToGroup";
		public static string sCap_AddToGroupMultiRecs = "AddToGroupMultipleRecs"; 
		public static string sCap_DupGroupRecord = "DupGroupRecord"; 
		public static string sCap_GroupNotFound = "GroupNotFound";

		public static string sCap_SelectGroup= "SelectGroup";
	
		public static string sCap_AddFindOrSavedToGroup = "AddFindOrSavedToGroup";
		public static string sCap_AddAdvFindToGroup = "AddAdvFindToGroup";
		public static string sCap_AddGroupToGroup= "AddGroupToGroup";
		
		public static string sCap_TLNewStep1 = "newstep1";
		public static string sCap_TLNewStep2 = "newstep2";
		public static string sCap_TLNewStep3 = "newstep3";
		public static string sCap_TLNewStep4 = "newstep4";
		public static string sCap_PrivacyLevel = "PrivacyLevel";
		public static string sCap_GroupInfoAdmin = "GroupInfoAdmin";
		public static string sCap_GroupAllUsers = "GroupAllUsers";
		public static string sCap_GroupPrivate = "GroupPrivate";
		public static string sCap_GroupCommRecipTitle = "GroupCommRecipTitle";
		public static string sCap_RefreshFixedWarning = "RefreshFixedWarning";
		public static string sCap_NoGroupsFoundForEntity = "NoGroupsFoundForEntity";
		public static string sCap_NumGroupRecsOmitted = "NumGroupRecsOmitted";
		public static string sCap_RecsAddedToGroup = "RecsAddedToGroup";
		public static string sCap_DeletedGroupRecs = "DeletedGroupRecs";
		public static string sCap_NumNonViewRecords = "NonViewRecords";
		public static string sCap_NonViewRecordMsg = "NonViewRecordMsg";
		public static string sCap_NumDupRecsNotAdded = "NumDupRecsNotAdded";
		
		public static string sCap_ReportCategory = "ReportCategory";

		public static string sFam_CompanyNotesOnly = "CompanyNotesOnly";
		public static string sFam_CoachingCaptions= "CoachingCaptions";
        public static string sFam_CoachingCaptionsConst = "CoachingCaptionsCommon";

        public static string sCap_CohAddEditCoachingCaption = "CohAddEditCoachingCaption";
        public static string sCap_CohCaptionsReusage = "CohCaptionsReusage";
        public static string sCap_CohCopyCaption = "CohCopyCaption";
        public static string sCap_CohLinkCaption = "CohLinkCaption";
        public static string sCap_CohCoachingCaptionsHeader = "CohCoachingCaptionsHeader";
        public static string sCap_CohCaptionsBodyAcceptsHTML = "CohCaptionsBodyAcceptsHTML";
        public static string sCap_CohNew = "CohNew";
        public static string sCap_CohLinked = "CohLinked";
        public static string sCap_CohCloned = "CohCloned";
        public static string sCap_CohPreviouslyUsed = "CohPreviouslyUsed";
        public static string sCap_CohMaximizeCoaching = "CohMaximizeCoaching";
        public static string sCap_CohMinimizeCoaching = "CohMinimizeCoaching";
        public static string sCap_CohHideCoaching = "CohHideCoaching";
        public static string sCap_CohUnHideCoaching = "CohUnHideCoaching";
        public static string sCap_CohHideAllCoaching = "CohHideAllCoaching";
        public static string sCap_CohConfirmHideAll = "CohConfirmHideAll";
        public static string sCap_CohUserFriendlyCaptionName = "CohUserFriendlyCaptionName";
        public static string sCap_CohEditWindowValidationCaptName = "CohEditWindowValidationCaptName";
        public static string sCap_CoachingHeader = "CoachingHeader";



		public static string sCap_MassUpdate = "MassUpdate";
		public static string sCap_UpdateTerritory = "UpdateTerritory";
		public static string sCap_UnableToMapField = "UnableToMapField";	
		public static string sCap_UserAssignThemselvesError = "UserAssignThemselves";
		public static string sCap_SelectedUserDisabledError = "SelectedUserDisabled";
		public static string sCap_SelectReassignInfoError = "SelectReassignInfo";
		public static string sCap_UserCanNotDisable = "UserDisableSelf";
		public static string sCap_TeamNoUserError = "TeamNoUser";
		public static string sCap_TabNewTab = "NewTabDef";
		public static string sCap_Selectitems = "SelectItems";
		public static string sCap_FieldUpdate = "FieldUpdate";
		public static string sCap_UpdateValue = "UpdateValues";
		public static string sCap_TabUpdateFieldSummary = "TabUpdateFieldSummary";
		public static string sCap_UpdatePotential = "UpdatePotential";
		public static string sCap_UpdateTerritoryTab = "UpdateTerritoryTab";
		public static string sCap_TerritoryTab = "TerritoryTab";
		public static string sCap_ParentRecords = "ParentRecords";
		public static string sCap_Children = "Children";

		public static string sFam_AdvFindEntities = "AdvFindEntities";
		public static string sCap_ButtonAdvFind = "AdvancedFind";
		public static string sCap_AdvancedFind = "AdvancedFind";
		public static string sCap_SaveAdvancedFind = "SaveAdvancedFind";
		public static string sCap_AdvancedFinds = "AdvancedFinds";
		public static string sCap_DeleteAdvFind = "DeleteAdvFind";
		public static string sCap_FindNameMissing = "FindNameMissing";
		public static string sCap_FindNameDuplicate = "FindNameDuplicate";
		public static string sCap_FindFieldsMissing = "FindFieldsMissing";
		public static string sCap_NoAdvancedFinds = "NoAdvancedFinds";
		public static string sCap_AdvancedFindSQL = "AdvancedFindSQL";
		public static string sCap_MissingAndOr = "MissingAndOr";
		public static string sCap_AndOrInvalid = "AndOrInvalid";
		public static string sCap_InvalidParenthesis = "InvalidParenthesis";
		public static string sCap_PreviewSQL = "PreviewSQL";
		public static string sFam_AdvFindOperators = "AdvFindOperators";
		public static string sCap_AdvFindEquals = "Equals";
		public static string sCap_AdvFindNotEquals = "NotEquals";
		public static string sCap_AdvFindGTEquals = "GTEquals";
		public static string sCap_AdvFindLTEquals = "LTEquals";
		public static string sCap_AdvFindBetween = "Between";

		public static string sCap_CustomPageNameConflict = "CustomPageNameConflict";

		public static string sCap_FullTxtEnabled  = "FullTxtEnabled";
		public static string sCap_Keyword = "Keyword";
		public static string sCap_EnterKeyword = "EnterKeyword";
		public static string sCap_KeywordSearch = "Keywordsearch";
		public static string sCap_KeywordSearchTxt = "KeywordSearchTxt";
		public static string sCap_results = "Results";
		public static string sCap_NoSelectionWarning = "NoSelectionWarning";
		public static string sCap_KeywordHelp = "KeywordHelp";
		public static string sCap_ConfigKeywordSearch = "ConfigKeywordSearch";
		public static string sCap_LastFullIndex = "LastFullIndex";
		public static string sCap_LastIncrIndex = "LastIncrIndex";
		public static string sCap_AlreadyHasKeywordView = "AlreadyHasKeywordView";
		public static string sCap_NoViewSelected = "NoViewSelected";
		public static string sCap_IndexOutofDate = "IndexOutofDate";
		public static string sCap_IndexNotUpdated = "IndexNotUpdated";
		public static string sCap_AdminIndexOutofDate = "AdminIndexOutofDate";
		public static string sCap_KeywordEntityHelp = "KeywordEntityHelp";
		public static string sCap_KeywordIndexBeingUpdated = "KeywordIndexBeingUpdated";
		public static string sCap_AdminIndexNotUpdated = "AdminIndexNotUpdated";
		public static string sCap_KeywordIndexNotRunning = "KeywordIndexNotRunning";
		public static string sCap_KeywordMaxResultsExceeded = "KeywordMaxResultsExceeded";
		public static string sCap_KeywordMaxResultsAllowed = "KeywordMaxResultsAllowed";
		public static string sCap_MissingKeywordIDField = "MissingKeywordIDField";

		public static string sCap_NoQuery = "NoQuery";
		public static string sCap_NoRecord = "NoRecord";
		public static string sCap_NoTeam = "NoTeam";
		
		public static string sCap_NoReassignUserSelected = "NoUserSelected";
		
		public static string sCap_IndividualDedupesDetected_OTL = "IndividualDedupesDetected_OTL";
		
		public static string sCap_TabPotentialUpdateFieldSummary = "TabPotentialUpdateFieldSummary";
		
		
		public static string sCap_MassUpdateQuery = "MassUpdateQuery";
		public static string sCap_TerritoryUpdateQuery = "TerritoryUpdateQuery";
		public static string sCap_InfoNoUpdateBlank = "InfoNoUpdateBlank";
		public static string sCap_TabEnterValues = "TabEnterValues";
		public static string sCap_PhoneNumberValue ="Phon_Number";
		public static string sCap_MaintainFieldInsert = "CF_Insert";
		public static string sCap_MaintainFieldClear = "CF_Clear";
		public static string sCap_MaintainFieldDelete = "CF_Delete";
		public static string sCap_MaintainFieldUpdate = "CF_Update";
		public static string sCap_OnlyAdminDisable = "OnlyAdminDisable";
		public static string sCap_OnlyAdminResource = "OnlyAdminResource";
		public static string sCap_OnlyAdminDelete = "OnlyAdminDelete";
		public static string sCap_PressContinueToLock = "PressContinueToLock";
		public static string sCap_AllUsersLoggedOut = "AllUsersLoggedOut";
		public static string sCap_LockSysFailed = "LockSysFailed";
		public static string sCap_PressContinueToUnLock = "PressContinueToUnLock";
		public static string sCap_NumUsersLoggedOn = "NumUsersLoggedOn";
		public static string sCap_SystemIsUnlocked = "SystemIsUnlocked";
		public static string sCap_DotNetErrors = "DotNetErrors";
		public static string sCap_DotNetBuildError = "DotNetBuildError";
		
		#endregion Fields 

		
	}
}
