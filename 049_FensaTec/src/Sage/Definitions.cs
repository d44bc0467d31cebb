using System;

namespace Sage
{
	/// <summary>
	/// The caption position relative to the data field
	/// </summary>
	public enum CaptionPositions
	{
		/// <summary>Caption is to the left of the field</summary>
		Left = 2,
		/// <summary>Caption is above the field</summary>
		Top = 1,
		/// <summary>Caption is to the left of the field</summary>
		LeftAlignedLeft =3,
		/// <summary>Caption is to the right of the field</summary>
		LeftAlignedRight = 6
	};
	
	/// <summary>
	/// DataSource  for an entry Field when we use the Submit method
	/// </summary>
	public enum DataSource
	{
		/// <summary>
		/// First its look in the Content Collection for the field value
		/// </summary>
		FromContent = 0,
		/// <summary>
		/// First its look for the the default DLL value
		/// </summary>
		FromDefault = 1
	};
	/// <summary>
	/// Default type for an entry Field
	/// </summary>
	public enum DefaultTypes
	{
		/// <summary>
		/// No Default
		/// </summary>
		NoDefault = 0,
		/// <summary>
		/// DefaultValue must be the default value
		/// </summary>
		DefaultValue = 1,
		/// <summary>
		/// The Default value is the current Userid
		/// </summary>
		CurrentUserId = 2,
		/// <summary>
		/// The current date and time
		/// </summary>
		CurrentDateTime = 6,
		/// <summary>
		/// The Default value is a date that is 30 days after today
		/// </summary>
		CurrentDatePlus30 = 14
	};
	/// <summary>
	/// Entry Component Types
	/// </summary>
	public enum EntryTypes
	{
		/// <summary>
		/// Text Entry Control
		/// </summary>
		Text = 10,
		/// <summary>
		/// Memo Entry Control
		/// </summary>
		MultiText = 11,
		/// <summary>
		/// Email Address Entry Control
		/// </summary>
		EmailText = 12,
		/// <summary>
		/// Url Entry Control
		/// </summary>
		UrlText = 13,
		/// <summary>
		/// Combo Box Entry Control (Competitor, Language
		/// </summary>
		Select = 21,
		/// <summary>
		/// User Selection Control
		/// </summary>
		UserSelect = 22,
		/// <summary>
		/// Channel Selection Control
		/// </summary>
		ChannelSelect = 23,
		/// <summary>
		/// Product Selection Control
		/// </summary>
		ProductSelect = 25,
		/// <summary>
		/// Selection Control
		/// </summary>
		SearchSelect = 26,
		/// <summary> 
		/// Selection Control
		/// </summary>
		SelectTable = 27,
		/// <summary>
		/// Multi Selection Control
		/// </summary>
		MultiSelect = 28,
		/// <summary>
		/// Integer Entry Control
		/// </summary>
		Integer = 31,
		/// <summary>
		/// Date and Time Entry control
		/// </summary>
		DateTime = 41,
		/// <summary>
		/// Date Entry Control
		/// </summary>
		Date = 42,
		/// <summary>
		/// Check Box Control
		/// </summary>
		CheckBox = 45,
		/// <summary>
		/// Target List Control
		/// </summary>
		TargetListSelect = 47,
		/// <summary>
		/// Password Control
		/// </summary>
		Password = 49,
		/// <summary>
		/// Currency (money) Control
		/// </summary>
		Currency = 51,
		/// <summary>
		/// Territory Control
		/// </summary>
		Territory = 53,
		/// <summary>
		/// Advanced Selection Control
		/// </summary>
		AdvSearchSelect = 56,
		/// <summary>
		/// CustomDotNet 
		/// </summary>
		CustomDotNet = 62
	};

	/// <summary>
	/// Address Types
	/// </summary>
	public enum AddressTypes
	{
		/// <summary>
		/// To
		/// </summary>
		TO = 0,
		/// <summary>
		/// CC
		/// </summary>
		CC  = 1,
		/// <summary>
		/// BCC
		/// </summary>
		BCC = 2
	};
}
