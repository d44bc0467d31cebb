/*
 * Declares shared enumerations with no methods or state: permission levels and kinds, a large set
 * of field and argument names, admin right names, numbered key slots, screen modes and system
 * parameter names. Many members carry a System.ComponentModel DescriptionAttribute whose text
 * often differs from the member name, so a lookup by description and a call to ToString give
 * different strings. Most members have explicit numbers, so the numbers, not the order of
 * declaration, fix each value. A few enums give two names one value, and for such a value
 * Enum.ToString or Enum.GetName may return either name.
 */
using System;
using System.ComponentModel;

namespace Sage {
	/// <summary>
	/// Four levels numbered 0 to 3, rising from None to Full, so the integers can be compared to
	/// tell a broader level from a narrower one. Cast from an integer, any value outside 0 to 3 is
	/// still accepted by the enum type but matches no named member.
	/// </summary>
	public enum PermissionLevels {
		iPerLevel_None = 0,
		iPerLevel_View = 1,
		iPerLevel_Update = 2,
		iPerLevel_Full = 3,
	};

	/// <summary>
	/// Kinds of access numbered 0 to 3. SELECT shares the value 0 with View, so the two compare
	/// equal, and formatting the value 0 may print either name.
	/// </summary>
	public enum PermissionType {
		View = 0,
		Edit = 1,
		Insert = 2,
		Delete = 3,
		/// <summary>The read right, as View.</summary>
		SELECT = View,
	};
	
	/// <summary>
	/// Every member has an explicit value from 0 to 255 with no gaps, and each except the last
	/// carries a DescriptionAttribute holding its text key. A new member should take the next free
	/// number, since reusing a number would make two names equal.
	/// </summary>
	public enum FieldNames {
		/// <summary>
		/// The key is in the attribute, not the name. Here UserID maps to "VALBEREN_USERID", so
		/// formatting the enum value gives "UserID" and not the key.
		/// </summary>
		[Description("VALBEREN_USERID") ] UserID = 0,
		[Description("PASSWORD") ] Password = 1,
		[Description("DATABASEALIAS") ] DatabaseAlias = 2,
		[Description("CHANGEPASSWORD") ] ChangePassword = 3,
		[Description("CHANGEPASSWORDCLICKED") ] ChangePasswordClicked = 4,
		[Description("NEWPASSWORD") ] NewPassword = 5,
		[Description("NEWPASSWORDCONFIRM") ] NewPasswordConfirm = 6,
		[Description("LOGOUT_URL") ] LogoutUrl = 7,
		/// <summary>
		/// The description and the name differ in meaning here: IPAddress is keyed by "USER_CODE".
		/// Code that needs the key must read the attribute.
		/// </summary>
		[Description("USER_CODE") ] IPAddress = 8,

		[Description("VER") ] Version = 9,
		[Description("machinename") ] MachineName = 10,
		[Description("REM") ] FromRemote = 11,
		/// <summary>
		/// UserIDDist and PasswordDist are keyed by "FileName1" and "FileCount". Pairings like
		/// these cannot be inferred from the names, so read the attribute.
		/// </summary>
		[Description("FileName1") ] UserIDDist = 12,
		[Description("FileCount") ] PasswordDist = 13,
		[Description("CleanNameString") ] String = 14,
		[Description("CleanNameStringReplace") ] StringReplace = 15,
		[Description("FileName") ] FileName = 16,
		[Description("DatePickField") ] DatePickField = 17,
		[Description("LoginAnyway") ] LoginAnyway = 18,
		[Description("SID") ] SessionID = 19,
		[Description("Act") ] Action = 20,
		[Description("Mode") ] Mode = 21,
		[Description("CLk") ] ClearLocks = 22,
		[Description("Act2") ] SecondaryAction = 23,

		/// <summary>
		/// This group uses one-letter keys such as "E" and "B". They are short and distinct only by
		/// case-sensitive comparison against the other descriptions, such as "ID" and "RF" further
		/// down.
		/// </summary>
		[Description("E") ] Entity = 24,
		[Description("B") ] BlockName = 25,
		[Description("T") ] TabGroupName = 26,
		[Description("J") ] CurrentFile = 27,
		[Description("F") ] PreviousFile = 28,
		[Description("I") ] GoBackToFile = 29,
		[Description("PostAction") ] PostAction = 30,

		[Description("SelectEditName") ] SelectEditName = 31,
		[Description("SelectShadowEditName") ] SelectShadowEditName = 32,

		[Description("RecentValue") ] RecentValue = 33,
		[Description("DoFollowUp") ] DoFollowUp = 34,
		[Description("DoFollowUpAppt") ] DoFollowUpAppt = 35,
		[Description("DoFollowUpTask") ] DoFollowUpTask = 36,
		[Description("DoFollowUpOpp") ] DoFollowUpOpp = 37,
		[Description("DoAddProduct") ] DoAddProducts = 38,

		[Description("MakeCommunicationYN") ] MakeCommunicationYN = 39,
		[Description("MakeCommunicationType") ] MakeCommunicationType = 40,
		[Description("entityid") ] EntityId = 41,
		[Description("colname") ] ColName = 42,
		[Description("WorkflowTable") ] WorkflowTable = 43,
		[Description("WkRl_TableList") ] sFldname_TableList = 44,
		
		[Description("PubId") ] PubId = 45,
		[Description("SubId") ] SubId = 46,
		[Description("ArticleId") ] ArticleId = 47,
		[Description("SoloServerHostName") ] SoloServerHostName = 48,
		[Description("ftpchecked") ] FTPChecked = 49,
		[Description("ftpaddress") ] FTPAddress = 50,
		[Description("ftpport") ] FTPPort = 51,
		[Description("ftplogin") ] FTPLogin = 52,
		[Description("ftppassword") ] FTPPassword = 53,
		[Description("ftpconfirm") ] FTPConfirm = 54,
		[Description("datafilter") ] DataFilter = 55,
		[Description("synchaction") ] SynchAction = 56,
		[Description("Clientmachine") ] ClientMachine = 57,
		[Description("mobiledevice") ] isMobile = 58,
		[Description("nids") ] NewRangesRequired = 59,
		[Description("bids") ] BackUpRangeRequired = 60,
		[Description("cltmch") ] SoloClientMachine = 61,

		[Description("JumpReturnCol") ] JumpReturnCol = 62,
		[Description("JumpIdField") ] JumpIdField = 63,
		[Description("JumpNameField") ] JumpNameField = 64,
		[Description("SearchEntity") ] SearchEntity = 65,
		[Description("SsDef") ] SSDefault = 66,
		[Description("ssId") ] SSSearchId = 67,
		[Description("SearchText") ] SearchText = 68,
		[Description("SearchTable") ] SearchTable = 69,
		[Description("SearchSql") ] SearchSql = 70,
		[Description("ViewField") ] ViewField = 71,
		[Description("OnChange") ] OnChange = 72,
		[Description("Restrictor") ] Restrictor = 73,
		[Description("RestrictorCount") ] RestrictorCount = 74,
		[Description("ID") ] RestrictorID = 75,
		[Description("RF") ] RestrictorField = 76,
		[Description("TiedField") ] sFldTiedField = 77,
		[Description("Multiple") ] Multiple = 78,
		[Description("LinkedField") ] LinkedField = 79,
		[Description("PersonSelfService") ] PersonSelfService = 80,
		[Description("HNA") ] HiddenNextAction = 81,
		[Description("HiddenRowCount") ] HiddenRowCount = 82,
		[Description("VisitorFollowUp") ] VisitorFollowUpTask = 83,
		[Description("NextID") ] NextID = 84,
		[Description("Keyword") ] Keyword = 85,
		/// <summary>
		/// This description is a phrase with spaces, an apostrophe and a question mark rather than
		/// an identifier-style key. Any code that builds names from descriptions must allow for
		/// such characters.
		/// </summary>
		[Description("Couldn't find what you wanted?") ] NotFound = 86,
		[Description("Text") ] AddKBItem = 87,
		[Description("BlockType") ] BlockType = 88,
		[Description("CloneObject") ] CloneObject = 89,

		[Description("UseGroup") ] UseGroup = 90,
		[Description("RelatedEntityID") ] RelatedEntityId = 91,
		[Description("LanguageCode") ] LanguageCode = 92,
		[Description("LanguageName") ] LanguageName = 93,
		[Description("LanguageCaption") ] LanguageCaption = 94,
		[Description("ChangeAllOccurrences") ] ChangeAllOccurrences = 95,
		[Description("SePr_Level") ] ProfileLevel = 96,

		[Description("iact") ] InterruptAction = 97,
		[Description("dpst") ] DropState = 98,
		[Description("dgru") ] DragRule = 99,
		[Description("dpru") ] DropRule = 100,
		[Description("dgst") ] DragState = 101,
		[Description("dgrln") ] DragRuleName = 102,
		[Description("dgstn") ] DragStateName = 103,
		[Description("dpmode") ] DropMode = 104,
		[Description("AddToRule") ] AddStateToThisRule = 105,
		[Description("trid") ] TransitionId = 106,
		[Description("_WorkflowId") ] WorkflowId = 107,
		[Description("WkInst") ] WorkflowInstance = 108,
		[Description("AcCond") ] ActionCondition = 109,
		[Description("AcTab") ] ActionTable = 110,
		[Description("ex") ] Expand = 111,
		[Description("setb") ] SetPreferredRule = 112,
		[Description("ispr") ] IsPreferredRule = 113,
		
		[Description("_HIDDENMode") ] Hiddenmode = 114,

		[Description("ReportName") ] ReportName = 115,
		[Description("ReportSource") ] ReportSource = 116,
		[Description("ReportType") ] ReportType = 117,
		[Description("ReportDesc") ] RepDesc = 118,
		[Description("ReportStyle") ] ReportStyle = 119,
		[Description("ReportBandsTotal") ] BandsSum = 120,
		[Description("ReportBandsTitle") ] BandsTitle = 121,
		[Description("ReportBandsSummary") ] BandsSummary = 122,
		[Description("ReportBandsDetail") ] BandsDetail = 123,
		[Description("ReportBandsFooter") ] BandsFooter = 124,
		[Description("ReportBandsHeader") ] BandsHeader = 125,
		[Description("ReportBandsChart") ] BandsChart = 126,
		[Description("TotalsType") ] TotalsType = 127,
		[Description("TotalsTypeHidden") ] TotalsTypeHidden = 128,
		[Description("PrivateReport") ] PrivateReport = 129,
		[Description("ChartAvailable") ] ChartAvailable = 130,
		[Description("FavouriteReport") ] FavouriteReport = 131,
		[Description("PrintFooterFirst") ] PrintFooterFirst = 132,
		[Description("PrintFooterLast") ] PrintFooterLast = 133,
		[Description("PrintHeaderFirst") ] PrintHeaderFirst = 134,
		[Description("PrintHeaderLast") ] PrintHeaderLast = 135,
		[Description("PrintNewPageTitle") ] PrintTitle = 136,
		[Description("PrintNewPageSummary") ] PrintSummary = 137,
		[Description("FooterLeftContent") ] FooterLeft = 138,
		[Description("FooterRightContent") ] FooterRight = 139,
		[Description("FooterCentreContent") ] FooterCentre = 140,
		[Description("ReportTitle") ] ReportTitle = 141,
		[Description("HeaderLeftContent") ] HeaderLeft = 142,
		[Description("HeaderRightContent") ] HeaderRight = 143,
		[Description("HeaderCentreContent") ] HeaderCentre = 144,
		[Description("ReportColumns") ] ReportColumns = 145,
		[Description("ReportSearchColumns") ] SearchColumns = 146,
		[Description("ReportOrderByColumns") ] OrderbyColumns = 147,
		[Description("ReportGroupByColumns") ] GroupByColumns = 148,
		[Description("ReportDDSearchColumns") ] DDSearchColumns = 149,
		[Description("ChartLeftField") ] ChartLeftField = 150,
		[Description("ChartBottomField") ] ChartBottomField = 151,
		[Description("ChartLeftCaption") ] ChartLeftCaption = 152,
		[Description("ChartBottomCaption") ] ChartBottomCaption = 153,
		[Description("ChartStyle") ] ChartStyle = 154,
		[Description("ChartLeftFunc") ] ChartLeftFunc = 155,
		[Description("ChartBottomFunc") ] ChartBottomFunc = 156,
		[Description("ChartGroupBy") ] ChartGroupBy = 157,
		[Description("ChartMultiBar") ] ChartMultiBar = 158,
		[Description("CrossTabField") ] CrossTabField = 159,
		[Description("_HIDDENReportColumns") ] HiddenReportColumns = 160,
		[Description("_HIDDENReportSearchColumns") ] HiddenSearchColumns = 161,
		[Description("_HIDDENReportOrderByColumns") ] HiddenOrderbyColumns = 162,
		[Description("_HIDDENReportGroupByColumns") ] HiddenGroupbyColumns = 163,
		[Description("_HIDDENChanges") ] HiddenAnyChanges = 164,
		[Description("_HIDDENAction") ] HiddenAction = 165,
		[Description("_HIDDENDDEntities") ] HiddenDDEntities = 166,
		[Description("_HIDDENDDFlag") ] HiddenDDFlag = 167,
		[Description("_HIDDENReportDDSearchColumns") ] HiddenDDSearchColumns = 168,
		[Description("_HIDDENReportDDEntityColumns") ] HiddenDDEntityColumns = 169,
		[Description("_HIDDENEntityColumn") ] HiddenEntityColumn = 170,
		[Description("_HIDDENSeachStr") ] HiddenSearchStr = 171,
		[Description("CandidateColumn") ] sFldname_CandidateColumn = 172,
		[Description("AutoHyperlinking") ] AutoHyperlinking = 173,
		[Description("ShowOriginalCurrency") ] ShowOriginalCurrency = 174,
		[Description("RunningUser") ] RunningUser = 175,
		[Description("RunningChan") ] RunningChan = 176,
		[Description("RunningTerr") ] RunningTerr = 177,
		[Description("SelectDistinct") ] SelectDistinct = 178,
		[Description("ReportCat") ] ReportCat = 179,
		[Description("SearchName") ] SearchName = 180,
		[Description("ReportOption") ] ReportOption = 181,
		[Description("ReportFilter") ] ReportFilter = 182,
		[Description("IncludeSubTerr") ] IncludeSubTerr = 183,
		[Description("LegendVisible") ] LegendVisible = 184,
		[Description("LegendAlignment") ] LegendAlignment = 185,
		[Description("InRangeField") ] InRangeField = 186,
		[Description("OutRangeField") ] OutRangeField = 187,
		[Description("DatePartition") ] DatePartition = 188,
		[Description("AdvancedFind") ] AdvancedFind = 189,
		[Description("Destination") ] Destination = 190,
		[Description("Orientation") ] Orientation = 191,
		[Description("PageSize") ] PageSize = 192,
		[Description("SummaryReportCat") ] SummaryReportCat = 193,
		[Description("_HIDDENDeleteSearches") ] HiddenDeleteSearches = 194,
		[Description("Parent") ] Parent = 195,
		[Description("AvailAllUsers") ] AvailAllUsers = 196,
		/// <summary>
		/// The key "Territory name" contains a space, unlike most keys in this enum.
		/// </summary>
		[Description("Territory name") ] Territory = 197,
		[Description("MergeUsers") ] TerrMergeUsers = 198,
		[Description("MergeKids") ] TerrMergeKids = 199,
		[Description("MergeCollapseTree") ] TerrMergeCollapseTree = 200,
		[Description("PrevCustomURL") ] PrevCustomURL = 201,
		[Description("EmailDir") ] EmailDir = 202,
		[Description("MdVer") ] MetadataVersion = 203,
		[Description("UsVer") ] UsersVersion = 204,
		[Description("PopupWin") ] PopupWindow = 205,
		[Description("FromWebPicker") ] FromWebPicker = 206,
		[Description("TargetListCat") ] TargetListCat = 207,
		[Description("TargetListFilter") ] TargetListFilter = 208,
		[Description("PageNumber") ] PageNumber = 209,
		[Description("_HIDDENSQL") ] HiddenSQL = 210,
		[Description("xpd") ] XPerday = 211,
		[Description("chan_rule") ] BrokerRule = 212,
		[Description("wkrl") ] WeekDays = 213,
		[Description("chan_users") ] UseChannelUsers = 214,
		[Description("ExportFile") ] ExportFile = 215,

		[Description("FileType") ] FileType = 216,
		[Description("CSVFile") ] CSVFile = 217,
		[Description("TextFile") ] TextFile = 218,
		[Description("ExcelFile") ] ExcelFile = 219,
		[Description("EmailSameAsPrev") ] EmailSameAsPrev = 220,
		[Description("EmailBody") ] EmailBody = 221,
		[Description("EmailFrom") ] EmailFrom = 222,
		[Description("MessageName") ] MessageName = 223,
		[Description("PrevEmailFilter") ] PrevEmailFilter = 224,
		[Description("EmailReplyTo") ] EmailReplyTo = 225,
		[Description("EmailSubject") ] EmailSubject = 226,
		[Description("PrevEmailDir") ] PrevEmailDir = 227,
		[Description("EmailDedupeOn") ] DedupeOn = 228,
		[Description("EmailOption") ] EmailOption = 229,
		[Description("HasAttachments") ] HasAttachments = 230,
		[Description("HasInlines") ] HasInlines = 231,
		[Description("HasHTMLSource") ] HasHTMLSource = 232,
		[Description("RefreshHTMLSource") ] RefreshHTMLSource = 233,
		[Description("BodyType") ] BodyType = 234,
		[Description("BodyFromFile") ] BodyFromFile = 235,
		[Description("SearchExtra") ] SearchExtra = 236,

		[Description("RefreshAll") ] RefreshAll = 237,
		[Description("RefreshTablesColumns") ] RefreshTablesColumns = 238,
		[Description("RefreshCustomObjects") ] RefreshCustomObjects = 239,
		[Description("RefreshTranslations") ] RefreshTranslations = 240,
		[Description("RefreshSystemParameters") ] RefreshSystemParameters = 241,
		[Description("RefreshViews") ] RefreshViews = 242,
		[Description("ExecuteRefresh") ] ExecuteRefresh = 243,

		[Description("BC") ] BreadCrumbs = 244,
		[Description("savefromrec") ] SavingFromRecurrence = 245,
		[Description("savedirect") ] SaveDirect = 246,

		[Description("SecurityID") ] SecurityID = 247,
		[Description("Permission") ] Permission = 248,
		[Description("SecurityType") ] SecurityType = 249,
		[Description("RecordID") ] RecordID = 250,
        [Description("dotnetdll")] DotNetDllName = 251,
        [Description("dotnetfunc")] DotNetFunction = 252,
        [Description("SearchNumericOperators")] SearchNumericOperators = 253,
        /// <summary>
        /// The member after this one, sArg_TabGroup = 255, has no DescriptionAttribute. A
        /// reflection lookup of the attribute on it returns nothing, so code reading descriptions
        /// must handle that case.
        /// </summary>
        [Description("KeywordPopupWindow")] KeywordPopupWindow = 254,
        /// <summary>The session key of the tab group the entity tab was opened from.</summary>
        sArg_TabGroup = 255,
    };

	/// <summary>
	/// No member has an explicit number, so the values run 0 to 11 in declaration order. Inserting
	/// or reordering members shifts every later value, which matters wherever these values are
	/// stored as integers.
	/// </summary>
	public enum InfoAdminRights {
		User_Per_Currency,
		User_Per_Customise,
		User_Per_Data,
		User_Per_DocLibrary,
		User_Per_Email,
		User_Per_Product,
		User_Per_SLABizCal,
		User_Per_SummaryReports,
		User_Per_Tree,
		User_Per_User,
		/// <summary>
		/// Only the last two members carry descriptions. "user_per_workflow" differs from the name
		/// only in case, and "User_PerAdminExtra" drops an underscore, so a comparison of names
		/// against descriptions must not assume they are equal.
		/// </summary>
		[Description("user_per_workflow") ] User_Per_Workflow,
		[Description("User_PerAdminExtra") ] User_Per_AdminExtra,
	};

	/// <summary>
	/// Numbered key slots from -1 up to 120. Some numbers are skipped (24, 74 and the range 82 to
	/// 109). Several names below alias existing values, so formatting such a value may yield either
	/// name.
	/// </summary>
	public enum KeyList {
		/// <summary>
		/// PreviousDominantKey (-1) and DominantKey (0) sit below the entity keys that start at 1.
		/// MinKey below is also -1, so it compares equal to PreviousDominantKey.
		/// </summary>
		PreviousDominantKey	= -1,
		DominantKey			= 0,
		CompanyId			= 1,  	
		PersonId			= 2,  	
		AddressId			= 3,  	
		UserId				= 4,  	
		ChannelId			= 5,  
		CommunicationId		= 6,  
		OpportunityId		= 7,   
		CaseId				= 8,  
		NoteId				= 9,   
		TeamId				= 10,  
		UserAdminId			= 11, 
		ChannelAdminId		= 12, 
		LockId				= 13, 
		TranslationId		= 14, 
		LibraryId			= 15, 
		ProductId			= 16, 
		CaseProgressId		= 17, 
		OpportunityProgressId = 18,
		CompanySearchKey   = 19,
		PersonSearchKey    = 20,
		OpportunitySearchKey = 21,
		CaseSearchKey      = 22,
		CommSearchKey      = 23,
		/// <summary>
		/// No member uses 24. The search keys stop at 23 and this key resumes at 25.
		/// </summary>
		TargetListId       = 25,
		OpportunityItemId  = 26,
		WorkflowId         = 27,
		WorkflowActionId   = 28,
		CustomDatabase     = 29,
		CustomTable        = 30,
		VisitorId		   = 31,
		UserPrefId         = 32,
		CampaignId         = 33,
		WaveId             = 34,
		WaveItemId         = 35,
		RecurrenceId       = 36,
		ForeignTableId     = 37,
		DataUploadId		= 38,
		MatchRulesId		= 39,
		CurrencyAdminId		= 40,
		ReportId			= 41,
		ComponentId			= 42,
		ComponentScriptId	= 43,
		LeadId				= 44,		
		LeadSearchKey		= 45,
		WorkflowStateId		= 46,
		MainWorkflowId		= 47,
		HelpLinkId			= 48,
		TransitionId		= 49,
		InstanceId			= 50,
		UserDeviceId		= 51,
		Article				= 52,
		Subscription		= 53,
		TerritoryId			= 54,
		LeadProgressId		= 55,
		LeadOppoMapId		= 56,
		RuleManagement		= 57,
		CustomEntity		= 58,
		TerritoryProfileId  = 59,
		FilterProfileId      = 60,
		GenericPage			= 61,
		ReportSearchID		= 62,
		CallID				= 63,
		ForecastID			= 64,
		CustomViewID		= 65,
		BusinessCalendarId	= 66,
		HolidaySetId		= 67,
		SolutionsId			= 68,
		SolutionSearchKey	= 69,
		SolutionProgressId	= 70,
		QuoteOrderID		= 71,
		LineItemID			= 72,
		ForecastHistoryID	= 73,
		/// <summary>
		/// No member uses 74. The number goes from ForecastHistoryID at 73 to SLAId at 75.
		/// </summary>
		SLAId				= 75,
		OEAdmin				= 76,
		OEAdminSub			= 77,
		NotificationId		= 78,
		PwdSecurID			= 79,
		ReportFavouriteID	= 80,
		AdvancedFindID		= 81,
		/// <summary>
		/// MinKey and MaxKey mark the bounds -1 and 120 and add no slots of their own. MaxKey
		/// equals CustomPage, so an array indexed by key needs 122 entries to cover -1 through 120
		/// once shifted by one.
		/// </summary>
		MinKey				= -1,
		MaxKey				= 120,

		/// <summary>
		/// These two alias CompanySearchKey (19) and SolutionSearchKey (69). The numbers between
		/// them also include non-search keys such as TargetListId (25) and SolutionsId (68), so a
		/// test that a key lies from Search_First to Search_Last accepts those keys too.
		/// </summary>
		Search_First		= CompanySearchKey,
		Search_Last			= SolutionSearchKey,
		/// <summary>
		/// These keys use the high numbers 110 to 113, above the run that ends at 81. CustomPage
		/// takes 120, the same value as MaxKey.
		/// </summary>
		NewCompanyKey		= 110,
		NewIndividualKey	= 111,
		NewLeadKey			= 112,
		NewSolutionKey		= 113,
		CustomPage			= 120
	};

	/// <summary>
	/// Screen modes numbered 0 to 7. View and Edit share their numbers, 0 and 1, with
	/// PermissionType.View and PermissionType.Edit, but they are separate types, so comparing
	/// across them needs an explicit cast.
	/// </summary>
	public enum Mode {
		View		= 0,	
		Edit		= 1,	
		Save		= 2,	
		PreDelete	= 3,	
		PostDelete	= 4,	
		/// <summary>
		/// Query by example (search): there is no single record in this mode.
		/// </summary>
		QBE			= 5,
		/// <summary>
		/// Clear (6) sits between QBE and New. New (7) is the highest value in this enum.
		/// </summary>
		Clear		= 6,
		/// <summary>An entry group built as a new screen; the host never posts it.</summary>
		New			= 7,

	};

	/// <summary>
	/// System parameter names numbered 0 to 33 with no gaps. Most carry no description, so a
	/// description lookup returns nothing for them, and the member name is then the only text
	/// available.
	/// </summary>
	public enum ParamNames {
		UseCompanies					= 0,
		DocTemplates					= 1,
		DocStore						= 2,
		GlobalDocStore					= 3,
		GlobalTemplateDocStore			= 4,
		Logging							= 5,
		SQLLogging						= 6,
		SystemLogging					= 7,
		/// <summary>
		/// The parameter's text key is "SQLLogQueryThresholdMs", not the member name
		/// SQLLoggingThreshold. The key's suffix shows the setting is in milliseconds.
		/// </summary>
		[Description("SQLLogQueryThresholdMs")] SQLLoggingThreshold = 8,
		SoloLogging						= 9,
		DefaultUserTimeFormat			= 10,
		DefaultUserDateFormat			= 11,
		DefaultUserUseAMPM				= 12,
		/// <summary>
		/// Each of these workflow flags is keyed by a description that differs from its member name
		/// in case or by abbreviation. For example, WorkflowOpportunity is keyed by "Workflowoppo",
		/// so the attribute text must be used when matching keys.
		/// </summary>
		[Description("Workflowcase")]		WorkflowCase		= 13,
		[Description("Workflowoppo")]		WorkflowOpportunity = 14,
		[Description("Workflowcompany")]	WorkflowCompany		= 15,
		[Description("Workflowperson")] 	WorkflowPerson		= 16,
		[Description("Workflowlead")]		WorkflowLead		= 17,
		[Description("WorkflowSolutions")]	WorkflowSolutions	= 18,
		Escalation						= 19,
		LooseEscalation					= 20,
		/// <summary>
		/// UseOpportunityItems is keyed by the shorter "UseOppItems". UseIndividuals after it has
		/// no description.
		/// </summary>
		[Description("UseOppItems")] UseOpportunityItems				= 21,
		UseIndividuals					= 22,
		ShowPipelineCompany				= 23,
		ServerTimeZone					= 24,
		DefaultUserTimeZone				= 25,
		DefaultTitle					= 26,
		FiscalYearStartMonth			= 27,
		OverWritableForecasts			= 28,
		ForecastPrecision				= 29,
		BaseCurrency					= 30,
		SingleCurrency					= 31,
		SearchForAllPeople				= 32,
		/// <summary>
		/// UseEscalationService is the last value, 33. It has no trailing comma, so a new member
		/// needs a comma added here first.
		/// </summary>
		UseEscalationService			= 33
	};

}
