/*
 * Declares enums that XmlSerializer maps into a fixed reporting-services XML namespace, and the
 * dual COM interfaces the engine exposes. IIARoot supplies the naming properties that
 * IIAMeasureGroup and IIASource inherit. IIARootCollection supplies counting, adding and clearing
 * for typed collections such as IIAMeasureGroups. IIASource gathers connection set-up, login
 * variants and read-only queries for the current catalog, provider, server, user and local cube
 * file, most offered both as a Get method and as a property.
 */
using System;
using System.Resources;
using System.Drawing.Imaging;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using Microsoft.Win32;
using System.Xml.XPath;
using System.Xml.Serialization;
using Microsoft.AnalysisServices.AdomdClient;

/// <summary>
/// Members take implicit values from 0 upward in declared order, so inserting one shifts every
/// later value. XmlSerializer writes the member name itself, so renaming a member changes the XML
/// text it reads and writes.
/// </summary>
[XmlType(Namespace = "http://schemas.microsoft.com/sqlserver/2003/12/reporting/reportingservices")]
public enum ItemTypeEnum
{
    Unknown,
    Folder,
    Report,
    Resource,
    LinkedReport,
    DataSource,
}

[XmlType(Namespace = "http://schemas.microsoft.com/sqlserver/2003/12/reporting/reportingservices")]
public enum ParameterTypeEnum
{
    Boolean,
    DateTime,
    Integer,
    Float,
    String,
}

[XmlType(Namespace = "http://schemas.microsoft.com/sqlserver/2003/12/reporting/reportingservices")]
public enum ParameterStateEnum
{
    HasValidValue,
    MissingValidValue,
    HasOutstandingDependencies,
    DynamicValuesUnavailable,
}

[XmlType(Namespace = "http://schemas.microsoft.com/sqlserver/2003/12/reporting/reportingservices")]
public enum WeekNumberEnum
{
    FirstWeek,
    SecondWeek,
    ThirdWeek,
    FourthWeek,
    LastWeek,
}

[XmlType(Namespace = "http://schemas.microsoft.com/sqlserver/2003/12/reporting/reportingservices")]
public enum BooleanOperatorEnum
{
    And,
    Or,
}

[XmlType(Namespace = "http://schemas.microsoft.com/sqlserver/2003/12/reporting/reportingservices")]
public enum ConditionEnum
{
    Contains,
    Equals,
}

[XmlType(Namespace = "http://schemas.microsoft.com/sqlserver/2003/12/reporting/reportingservices")]
public enum ExtensionTypeEnum
{
    Delivery,
    Render,
    Data,
    All,
}

[XmlType(Namespace = "http://schemas.microsoft.com/sqlserver/2003/12/reporting/reportingservices")]
public enum SensitivityEnum
{
    True,
    False,
    Auto,
}

[XmlType(Namespace = "http://schemas.microsoft.com/sqlserver/2003/12/reporting/reportingservices")]
public enum ScheduleStateEnum
{
    Ready,
    Running,
    Paused,
    Expired,
    Failing,
}

/// <summary>
/// None is the last member, with value 3, so a default-initialised field of this type reads as
/// Prompt (0), not None.
/// </summary>
[XmlType(Namespace = "http://schemas.microsoft.com/sqlserver/2003/12/reporting/reportingservices")]
public enum CredentialRetrievalEnum
{
    Prompt,
    Store,
    Integrated,
    None,
}

[XmlType(Namespace = "http://schemas.microsoft.com/sqlserver/2003/12/reporting/reportingservices")]
public enum ExecutionSettingEnum
{
    Live,
    Snapshot,
}

[XmlType(Namespace = "http://schemas.microsoft.com/sqlserver/2003/12/reporting/reportingservices")]
public enum JobTypeEnum
{
    User,
    System,
}

[XmlType(Namespace = "http://schemas.microsoft.com/sqlserver/2003/12/reporting/reportingservices")]
public enum JobActionEnum
{
    Render,
    SnapshotCreation,
    ReportHistoryCreation,
}

[XmlType(Namespace = "http://schemas.microsoft.com/sqlserver/2003/12/reporting/reportingservices")]
public enum JobStatusEnum
{
    New,
    Running,
    CancelRequested,
}

[XmlType(Namespace = "http://schemas.microsoft.com/sqlserver/2003/12/reporting/reportingservices")]
public enum ItemNamespaceEnum
{
    PathBased,
    GUIDBased,
}

namespace IAEngine
{
    /// <summary>
    /// InterfaceIsDual exposes the members both through IDispatch for late-bound callers and
    /// through the vtable for early-bound COM clients.
    /// </summary>
    [InterfaceType(ComInterfaceType.InterfaceIsDual)]
    [ComVisible(true)]
    public interface IIARoot
    {
      	string Name { get ; set; }
      	string ShortName { get ; set; }
      	string UniqueName { get ; set; }
      	string Caption { get ; set; }
      	string Description { get ; set; }
    }

    [InterfaceType(ComInterfaceType.InterfaceIsDual)]
    [ComVisible(true)]
    public interface IIAMeasureGroup : IIARoot
    {
        /// <summary>
        /// Returns an IAMember from the user-session namespace rather than a measure-group type.
        /// </summary>
        global::IAEngine.IAUserSession.IAMember Member { get; }
    }
    [InterfaceType(ComInterfaceType.InterfaceIsDual)]
    [ComVisible(true)]
    public interface IIAMeasureGroups:IIARootCollection
    {
        /// <summary>
        /// The indexer key is typed object, so the kinds of key it accepts are left to the
        /// implementing class.
        /// </summary>
        global::IAEngine.IAUserSession.IAMeasureGroup this[object index] { get; }
    }


    [InterfaceType(ComInterfaceType.InterfaceIsDual)]
    [ComVisible(true)]
    public interface IIARootCollection
    {
        int Count { get; }
        void Add(object aValue);
        /// <summary>
        /// AddItem is a write-only property that takes the same object argument as Add, giving COM
        /// callers an assignment form of adding.
        /// </summary>
        object AddItem { set ; }
        void Clear();
    }
    
    [InterfaceType(ComInterfaceType.InterfaceIsDual)]
    [ComVisible(true)]
    public interface IIASource:IIARoot
    {
    
    
    	/// <summary>
    	/// SetLogin, SetProvider and SetServer set connection parts one at a time. The Login
    	/// overloads take them in a single call, and the two-argument form omits user and password.
    	/// </summary>
    	void SetLogin(string aUser, string aPw);
    	void SetProvider(string aProvider);
    	void SetServer(string aServer);
    	void Login(string aProvider, string aServer, string aUser, string aPw);
    	void Login(string aProvider, string aServer);
    	/// <summary>
    	/// Takes a cube file path where the other logins take a server name.
    	/// </summary>
    	void LoginCubeFile(string aProvider, string aCubeFile);
    	global::IAEngine.IAMetadata.IACatalogs GetCatalogs();
    	global::IAEngine.IAMetadata.IACatalogs Catalogs {get;} 
    	/// <summary>
    	/// Looks up one catalog by name and is the only catalog accessor without a matching
    	/// property.
    	/// </summary>
    	global::IAEngine.IAMetadata.IACatalog Catalog (string aName);
    
    	string GetCurrentCatalog();
    	string CurrentCatalog {get;} 
    	global::IAEngine.IAMetadata.IAProvider GetCurrentProvider();
    	global::IAEngine.IAMetadata.IAProvider CurrentProvider {get;} 
    	string GetCurrentServer();
    	string CurrentServer {get;} 
    	string GetCurrentUserName();
    	string CurrentUserName {get;} 
    	bool IsLocalFileInUse();
    	bool LocalFileInUse {get;} 
    	string GetLocalFileName();
    	string LocalFileName {get;} 
    	global::IAEngine.IAMetadata.IAProviders GetProviders();
    	global::IAEngine.IAMetadata.IAProviders Providers {get;} 
    }
    
}
