/*
 * Declares enumerations only, with no behaviour of their own. The Sage namespace holds a list of
 * style names and a list of user options. FensaTec.Graphics holds groups of choices for bar
 * shapes, chart kinds, effects, fonts, gradients, organisation trees, pens and pipelines. Every
 * member takes an implicit value counting up from zero in the order written, so a member's
 * position, not its name, fixes its number. Many Sage members carry a System.ComponentModel
 * Description attribute whose text is kept apart from the member name.
 */
using System.Net.Sockets;
using Microsoft.Win32;
using System.CodeDom;
using System.CodeDom.Compiler;
using System.ComponentModel;
using FensaTec.Graphics;

namespace Sage
{
	/// <summary>
	/// Each Description holds a text independent of the member name; members written without one
	/// carry no DescriptionAttribute, so reflection finds no attribute on them.
	/// </summary>
	public enum Styles
	{
		/// <summary>
		/// Values count from zero: MenuItem is 0, MenuSubItem 1, and so on to Logo at 7 and Splash
		/// at 8; inserting or moving a member shifts every later value, so numbers already stored
		/// or passed elsewhere would then name different members.
		/// </summary>
		[Description("MENUITEM")] MenuItem,
		[Description("MENUSUBITEM")] MenuSubItem,
		[Description("MENUITEM2")] MenuItem2,
		[Description("MENUITEMLINE")] MenuItemLine,
		[Description("MENUTOPFADE")] MenuTopFade,
		[Description("MAINBODY")] MainBody,
		[Description("POPUPMENUITEM")] PopupMenuItem,
		Logo,
		Splash,
		[Description("TOPBODY")] TopBody,
		[Description("TOPRIGHTBODY")] TopRightBody,
		[Description("TOPHEADING")] TopHeading,
		[Description("TOPCAPTION")] TopCaption,
		/// <summary>
		/// The text need not match the name: TopBreadCrumb is tagged "TOPBC", TableHeadBeige
		/// "TABLEHEAD3" and DashPanelHead "DashPH", so upper-casing a member name does not give its
		/// Description.
		/// </summary>
		[Description("TOPBC")] TopBreadCrumb,
		[Description("TOPSUBHEADING")] TopSubHeading,
		[Description("TOPSELECTUSER")] TopSelectUser,
		[Description("TOPSELECTCHANNEL")] TopSelectChannel,
		[Description("SEARCHBODY")] SearchBody,
		[Description("GRIDHEAD")] GridHead,
		[Description("TABON")] TabOn,
		[Description("TABOFF")] TabOff,
		[Description("VIEWBOXCAPTION")] ViewBoxCaption,
		[Description("VIEWBOXCAPTIONHIGHLIGHT")] ViewBoxCaptionHighlight,
		[Description("VIEWBOX")] ViewBox,
		[Description("VIEWBOX2")] ViewBox2,
		ViewBoxBG,
		[Description("EDITLIST")] EditList,
		[Description("TABLEHEAD")] TableHead,
		[Description("TABLEHEADNOBACK")] TableHeadNoBack,
		[Description("TABLEHEAD2")] TableHead2,
		[Description("TABLEHEAD3")] TableHeadBeige,
		[Description("TABLEHEADBLANK")] TableHeadBlank,
		[Description("JUMPSTARTs")] JumpStart, // Note s for JUMPSTART
		/// <summary>
		/// Row2 sits three values after Row1 because ReportRow1 and ReportRow2 come between them,
		/// and neither of those two has a Description.
		/// </summary>
		[Description("ROW1")] Row1,
		ReportRow1, // Added to allow localisation without move of text
		ReportRow2, // Added to allow localisation without move of text
		[Description("ROW2")] Row2,
		[Description("REDROW1")] RedRow1,
		[Description("REDROW2")] RedRow2,
		[Description("BOLDREDROW1")] BOLDRedRow1,
		[Description("BOLDREDROW2")] BOLDRedRow2,
		/// <summary>
		/// Case is not uniform in the texts: "ROWGap" mixes cases, "workflow" is all lower case,
		/// and several Dash and Admin texts are mixed case.
		/// </summary>
		[Description("ROWGap")] RowGap,
		Button,
		DashBoard,
		DashHead,
		DashPanel,
		[Description("DashPH")] DashPanelHead,
		[Description("DashPanTab")] DashPanelTable,
		DashButton,
		ButtonItem,
		ButtonMenu,
		SmallButtonItem,
		FilterButtonItem,
		ErrorContent,
		[Description("ErrorContent2")] ErrorContentLeft,
		WarningContent,
		InfoContent,
		SelectPageBody,
		[Description("CONTENT")] Content,
		[Description("WORKCONTENT")] WorkflowContent,
		[Description("CONTENT_LPADDING")] ContentLPadding,
		[Description("EDIT")] Edit,
		[Description("GRAYEDEDIT")] GrayedEdit,
		[Description("NEWPOPUP")] NewPopup,
		[Description("FINDPOPUP")] FindPopup,
		[Description("RECENTBODY")] RecentBody,
		[Description("RECENTPOPUP")] RecentPopup,
		[Description("RECENTITEM")] RecentItem,
		[Description("RECENTHEAD")] RecentHead,
		[Description("RECENTTEXT")] RecentText,
		[Description("COMPANYPOPUP")] CompanyPopup,
		[Description("MOSTRECENT")] MostRecent,
		[Description("MOSTRECENTPOPUP")] MostRecentPopup,
		[Description("CALENDARITEM")] CalendarItem,
		[Description("ZOOMPOPUP")] ZoomPopup,
		[Description("ZOOMPOPUP0")] ZoomPopup0,
		[Description("ZOOMPOPUP1")] ZoomPopup1,
		[Description("ZOOMPOPUP2")] ZoomPopup2,
		[Description("ZOOMPOPUP2A")] ZoomPopup2A,
		[Description("ZOOMPOPUP4")] ZoomPopup4,
		[Description("ZOOMHEADING")] ZoomHeading,
		[Description("LATECALENDARITEM")] LateCalendarItem,
		[Description("NOWCALENDARITEM")] NowCalendarItem,
		[Description("NOWCALENDARITEMNORMAL")] NowCalendarItemNormal,
		[Description("NOWCALENDARITEMBOLD")] NowCalendarItemBold,
		[Description("CALENDARURL")] CalendarUrl,
		[Description("CALENDARHEAD")] CalendarHeading,
		[Description("SENDOPT")] SendOption,
		CustomList,
		AddButton,
		ReportSelections,
		[Description("workflow")] Workflow,
		Notification,
		NotificationSel,
		[Description("GRAYEDTEXT")] GrayedText,
		[Description("LOGINBACK")] LoginBackground,
		[Description("LOGINBOX")] LoginBox,
		[Description("SIMPLEGRIDBOLD")] SimpleGridBold,
		[Description("SIMPLEGRIDCONTENT")] SimpleGridContent,
		[Description("WEBLINK")] WebLink,
		[Description("EMAILLINK")] EmailLink,
		[Description("VIEWRULE")] ViewRule,
		[Description("VIEWSTATE")] ViewState,
		[Description("ACTIONGRIDEDGE")] ActionGridEdge,
		[Description("EDITBUTTON")] EditButton,
		[Description("PANELEFTCORNER")] PaneLeftCorner,
		[Description("PANEREPEAT")] PaneRepeat,
		[Description("PANERIGHTCORNER")] PaneRightCorner,
		[Description("MENUVERTICALLINE")] MenuVerticalLine,
		[Description("MENUBLANKLINE")] MenuBlankLine,
		[Description("VERTICALTAB")] VerticalTab,
		[Description("VERTICALTABOFF")] VerticalTabOff,
		[Description("VERTICALTABON")] VerticalTabOn,
		[Description("VFIRSTLEFTONTAB")] VFirstLeftOnTab,
		[Description("VFIRSTLEFTOFFTAB")] VFirstLeftOffTab,
		[Description("CALENDARLISTBG")] CalendarListBG,
		[Description("TABLEBORDERRIGHT")] TableBorderRight,
		[Description("TABLEBORDERLEFT")] TableBorderLeft,
		[Description("TABLEBORDERBOTTOM")] TableBorderBottom,
		[Description("TABLETOPBORDER")] TableTopBorder,
		[Description("TABBOTTOM")] TabBottom,
		[Description("TABBOTTOMON")] TabBottomOn,
		[Description("TABBOTTOMOFF")] TabBottomOff,
		[Description("TOPREPORTSELECTUSER")] TopReportSelectUser,
		[Description("CALENDARHEADING1")] CalendarHeading1,
		[Description("WFBUTTON")] WFButton,
		[Description("SMALLBUTTONITEMGO")] SmallButtonItemGO,
		[Description("DDFIELDSTABLE")] DDFieldsTable,
		BeigeBG,
		[Description("VIEWTODAY")] ViewToday,
		AdminHomeDescription,
		AdminHomeName,
		AdminHeader,
		[Description("AdminHeaderDesc")] AdminHeaderDescription,
		AdminMedium,
		[Description("BLOCKTITLE")] BlockTitle,
		SearchSelectPopup,
		SearchSelectTied,
		SearchSelectText,
		[Description("SearchSelectTextR")] SearchSelectTextReverse,
		CalHeading,
		CalContent,
		[Description("TABTITLE")] TabTitle,
		SelfServiceHeader,

		/* Dashboard */
		DashboardTitle,	
		/// <summary>
		/// In the Dashboard and Coaching groups, only DashboardContentEditBorder carries a
		/// Description, and its text "DashboardEditBorder" drops the word Content.
		/// </summary>
		DashboardColumn,
		DashboardContentBorder,			
		[Description("DashboardEditBorder")] DashboardContentEditBorder,
		DashboardContentItem,
		DashboardContentHeader,	
		DashboardButtonsField,	
		DashboardContentList,	
		TOMREPEAT,
		DashboardShowAll,	
		DashboardTitle2,
		DashboardTitle3,	
		EmptyBlock,
		FullBlock,
		DashboardCalendarItem,	
		DashboardCalendarDate,
		DashboardCalendarTime,

		/* Coaching */
		CoachingCaptionTitle,
		/// <summary>
		/// The Coaching group closes the enum, so members appended after it leave all earlier
		/// values unchanged.
		/// </summary>
		CoachingCaptionBody,
		CoachingCaptionInlineEditLink,
		CoachingTitle2,
	
	}

	/// <summary>
	/// Every member here has a Description, and the texts follow three patterns as they stand: an
	/// NSet_ prefix, a single USet_ prefix on DisplayCurrency, and lower-case single words for the
	/// pipeline and to-do options.
	/// </summary>
	public enum UserOptions
	{
		[Description("NSet_LoginTo")] DefaultToDo,
		[Description("NSet_CalendarView")] CalendarView,
		[Description("NSet_UserUseAMPM")] UseAMPM,
		[Description("NSet_UserDateFormat")] DateFormat,
		[Description("NSet_UserTimeFormat")] TimeFormat,
		[Description("NSet_WeekStartDay")] WeekStartDay,
		[Description("NSet_InitialFindScreen")] InitialFindScreen,
		[Description("NSet_GridSize")] GridSize,
		[Description("NSet_DecimalPoint")] DecimalPoint,
		[Description("NSet_DecimalPlaces")] DecimalPlaces,
		[Description("NSet_ThousandSeparator")] ThousandSeparator,
		[Description("USet_Currency")] DisplayCurrency,
		[Description("leadpipe")] LeadPipeline,
		[Description("oppopipe")] OpportunityPipeline,
		[Description("casepipe")] CasePipeline,
		[Description("solutionsintodo")] SolutionsInToDo,
		[Description("outboundcallsintodo")] OutboundCallsinToDo
	}
}

namespace FensaTec.Graphics
{
	/// <summary>
	/// The first seven members are shapes, valued 0 to 6, while SideMargins and NoSideMargins (7
	/// and 8) govern spacing, so both kinds share one numbering.
	/// </summary>
	public enum ChartBarStyles
	{
		Arrow,
		Ellipse,
		Cylinder,
		Pyramid,
		InvPyramid,
		Rectangle,
		RectGradient,
		//Show or hide the space between the bars of different categories.
		SideMargins,
		NoSideMargins
	}
	
	/// <summary>
	/// Arrows here (value 1) and Arrow in ChartBarStyles (value 0) belong to different enums and
	/// cannot be used for each other without a cast.
	/// </summary>
	public enum ChartStyleNames
	{
		Area,
		Arrows,
		Bar,
		Bubbles,
		FastLine,
		Gantt,
		HorizontalBar,
		Line,
		Pie,
		Point,
		Stairs
	}

	public enum EffectProperties
	{
		Zoom,
		Transparent,
		Dither,
		Merge,
		DisplayErrors,
		Clear,
		ChangeColor
	}

	public enum FontProperties
	{
		Name,
		Size,
		Color,
		Bold,
		Italic,
		Underline,
		Strikeout,
		Rotate
	}

	/// <summary>
	/// Four directions, valued 0 for TopToBottom to 3 for RightToLeft.
	/// </summary>
	public enum GradientDirection
	{
		TopToBottom,
		BottomToTop,
		LeftToRight,
		RightToLeft
	}

	/// <summary>
	/// GetLargestLevelSize and GetLevelCount are named like queries, but as enum members they are
	/// only values, like the rest.
	/// </summary>
	public enum OrgTreeProperties
	{
		Add,
		Animated,
		BoxHeight,
		BoxStyle,
		BoxWidth,
		EntityIcon,
		EntityImage,
		FullBoxWidth,
		FullBoxHeight,
		GetLargestLevelSize,
		GetLevelCount,
		LineStyle
	}

	/// <summary>
	/// Color is 1 here but 2 in FontProperties, so the two Color members cannot be exchanged by
	/// number.
	/// </summary>
	public enum PenProperties
	{
		Style,
		Color,
		Width
	}

	/// <summary>
	/// Nine members, valued 0 for Animated to 8 for UseGradient.
	/// </summary>
	public enum PipelineStyles
	{
		Animated,
		PipeHeight,
		PipeWidth,
		Selected,
		SelectedHeight,
		SelectedWidth,
		Shape,
		ShowLegend,
		UseGradient
	}
}
