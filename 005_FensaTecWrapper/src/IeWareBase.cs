using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace FensaTec.Wrapper
{
    /// <summary>
    /// The interface representing COM valbeRenBase.
    /// </summary>
    [ComImport]
    [TypeLibType(TypeLibTypeFlags.FDispatchable | TypeLibTypeFlags.FDual)]
    [Guid("3AE723BB-45EA-11D5-A987-005004A81B13")]
    public interface IeWareBase : IeWare
    {
        /// <summary>
        /// A block which is uniquely identified with the name specified in BlockName. If there is no object with the unique identifier, the method spawns a run-time error.
        /// </summary>
        /// <param name="BlockName">
        /// The name uniquely identifying the block to return.
        /// </param>
        /// <returns>
        /// The block with the specified name identifier is returned.
        /// </returns>
        [DispId(1)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        object GetBlock([In][MarshalAs(UnmanagedType.BStr)] string BlockName);

        /// <summary>
        /// Creates a new record in the specified table.
        /// </summary>
        /// <param name="TableName">
        /// The database table from which the record is drawn.
        /// </param>
        /// <param name="MachineName">
        /// Optional. The name of the machine on which the record is created.
        /// </param>
        /// <returns>The new record.</returns>
        [DispId(3)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Interface)]
        valbeRenRecord CreateRecord([In][MarshalAs(UnmanagedType.BStr)] string TableName, [In][MarshalAs(UnmanagedType.BStr)][Optional] string MachineName);

        /// <summary>
        /// Locates a record within the database which matches a query string.
        /// </summary>
        /// <param name="TableName">
        /// The database table from which the record is drawn.
        /// </param>
        /// <param name="QueryString">
        /// A query string which matches or closely matches the record(s) being searched for.
        /// </param>
        /// <returns>
        /// The record which matches the query string.
        /// </returns>
        [DispId(4)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Interface)]
        valbeRenRecord FindRecord([In][MarshalAs(UnmanagedType.BStr)] string TableName, [In][MarshalAs(UnmanagedType.BStr)] string QueryString);

        /// <summary>
        /// Returns a query object for the specified SQL statement.
        /// </summary>
        /// <param name="SQL">
        /// The SQL Select statement to execute.Required.
        /// </param>
        /// <param name="Database">
        /// The name of the database to make the query. Defaults to the current database.Optional.
        /// </param>
        /// <returns>
        /// The query object.
        /// </returns>
        [DispId(5)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Interface)]
        valbeRenQuery CreateQueryObj([In][MarshalAs(UnmanagedType.BStr)] string SQL, [In][MarshalAs(UnmanagedType.BStr)][Optional] string Database);

        /// <summary>
        /// Returns a translated string from a reference frame.
        /// </summary>
        /// <param name="vFamily">
        /// The name of the reference frame containing the string to be translated.
        /// </param>
        /// <param name="vCaption">
        /// The caption to translate.
        /// </param>
        /// <returns>
        /// A string translated from a reference string matching the specified parameter.
        /// </returns>
        [DispId(102)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string GetTrans([In][MarshalAs(UnmanagedType.BStr)] string vFamily, [In][MarshalAs(UnmanagedType.BStr)] string vCaption);

        /// <summary>
        /// Refreshes the translation and metadata caches.
        /// </summary>
        /// <param name="Family">
        /// Optional. if specified (and not "All"), refreshes entries only for the specified Family, else refreshes entries for all the families.
        /// </param>
        /// <param name="Database">
        /// The Database that needs to have the MetaData refreshed. If not present, default database used.
        /// </param>
        [DispId(66)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void RefreshMetadata([In][Optional][MarshalAs(UnmanagedType.BStr)] string Family, [In][Optional][MarshalAs(UnmanagedType.BStr)] string Database);

        /// <summary>
        /// Creates an entity.
        /// </summary>
        /// <param name="TableName">
        /// The database table from which the entity class is to be drawn.
        /// </param>
        /// <returns>
        /// A new entity of the specified type.
        /// </returns>
        [DispId(800)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        object CreateEntity([In][MarshalAs(UnmanagedType.BStr)] string TableName);

        /// <summary>
        /// Locates an entity within the database using simple searching logic.
        /// </summary>
        /// <param name="TableName">
        /// The database table from which the entity is drawn.
        /// </param>
        /// <param name="FieldName">
        /// The name of the field to use in the search.
        /// </param>
        /// <param name="Value">
        /// The information to search for.
        /// </param>
        /// <returns>
        /// The entity.
        /// </returns>
        [DispId(801)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        object FindEntity([In][MarshalAs(UnmanagedType.BStr)] string TableName, [In][MarshalAs(UnmanagedType.BStr)] string FieldName, [In][MarshalAs(UnmanagedType.Struct)] object Value);

        /// <summary>
        /// Creates a custom record.
        /// </summary>
        /// <param name="Script">
        /// The script used to build the record.
        /// </param>
        /// <param name="Context">
        /// The context of the running script.
        /// </param>
        /// <returns>
        /// A custom record.
        /// </returns>
        [DispId(36)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Interface)]
        valbeRenCustomRecord CreateCustomRecord([In][MarshalAs(UnmanagedType.BStr)] string Script, [In][MarshalAs(UnmanagedType.Struct)] object Context);

        /// <summary>
        /// Marks the beginning of an explicit transaction.
        /// </summary>
        /// <param name="Database">The name of the database to add the transaction to.</param>
        [DispId(4129)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void BeginTrans([In][Optional][MarshalAs(UnmanagedType.BStr)] string Database);

        /// <summary>
        /// Marks the end of a successful implicit or explicit transaction.
        /// </summary>
        /// <param name="Database">Optional. The name of the database to commit the transaction on. Default is current database.</param>
        [DispId(4130)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void CommitTrans([In][Optional][MarshalAs(UnmanagedType.BStr)] string Database);

        /// <summary>
        /// Rolls back a transaction at any time.
        /// </summary>
        /// <param name="Database">Optional. The name of the database to perform roll back on. Default is current database.</param>
        [DispId(4131)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void RollBackTrans([In][Optional][MarshalAs(UnmanagedType.BStr)] string Database);

        /// <summary>
        /// Returns HTML text for a Page.
        /// </summary>
        /// <param name="GroupName">Optional. If present, the Page is highlighted.</param>
        /// <returns>String of HTML.</returns>
        [DispId(62)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string GetPage([In][Optional][MarshalAs(UnmanagedType.BStr)] string GroupName);

        /// <summary>
        /// Adds a parameter and its value to the list of URL parameters used by the next invocation of GetPage.
        /// </summary>
        /// <param name="Content">A URL parameter and value, for example "Country=UK".</param>
        [DispId(72)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void AddContent([In][MarshalAs(UnmanagedType.BStr)] string Content);

        /// <summary>
        /// Gets the next unique id.
        /// </summary>
        /// <param name="ATableName">Optional. The name of the table.</param>
        /// <param name="ADriver">Optional. The name of the database driver.</param>
        /// <param name="AServer">Optional. The name of the machine on which the database is located.</param>
        /// <param name="ADatabaseName">Optional. The name of the database.</param>
        /// <param name="ALogin">Optional. The login of the database user with rights to access TableName in the database.</param>
        /// <param name="APassword">Optional. The password of the database user with rights to access TableName in the database.</param>
        /// <returns>The new id.</returns>
        [DispId(73)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        int GetNextId([In][Optional][MarshalAs(UnmanagedType.BStr)] string ATableName, [In][Optional][MarshalAs(UnmanagedType.BStr)] string ADriver, [In][Optional][MarshalAs(UnmanagedType.BStr)] string AServer, [In][Optional][MarshalAs(UnmanagedType.BStr)] string ADatabaseName, [In][Optional][MarshalAs(UnmanagedType.BStr)] string ALogin, [In][Optional][MarshalAs(UnmanagedType.BStr)] string APassword);

        /// <summary>
        /// Returns a string of HTML
        /// </summary>
        /// <param name="ObjectName">Name of an valbeRenView.</param>
        /// <returns>String of HTML</returns>
        [DispId(27)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string GetViewHTML([In][MarshalAs(UnmanagedType.BStr)] string ObjectName);

        /// <summary>
        /// Initialize a Page and Returns HTML text for the start of the page.
        /// </summary>
        /// <param name="QueryString">The remote system's QueryString.</param>
        /// <param name="ContentString">The remote system's Content string.</param>
        /// <param name="HTTPS">Optional. Whether to use HTTPS.</param>
        /// <param name="HostName">Optional. The server name hosting the programs.</param>
        /// <param name="NoToHistory">Optional. Whether Page should be added to history.</param>
        /// <param name="UserAgent">Optional. The remote system's User agent.</param>
        /// <param name="Accept">Optional. The remote system's Accept header.</param>
        /// <returns>String of HTML.</returns>
        [DispId(24)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string Init([In][MarshalAs(UnmanagedType.BStr)] string QueryString, [In][MarshalAs(UnmanagedType.BStr)] string ContentString, [In][Optional][MarshalAs(UnmanagedType.BStr)] string HTTPS, [In][Optional][MarshalAs(UnmanagedType.BStr)] string HostName, [In][Optional] bool NoToHistory, [In][Optional][MarshalAs(UnmanagedType.BStr)] string UserAgent, [In][Optional][MarshalAs(UnmanagedType.BStr)] string Accept);

        /// <summary>
        /// Returns the tabs of a Page.
        /// </summary>
        /// <param name="GroupName">Optional. If present, the Page is highlighted.</param>
        /// <returns>String of HTML</returns>
        [DispId(25)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string GetTabs([In][Optional][MarshalAs(UnmanagedType.BStr)] string GroupName);

        /// <summary>
        /// Creates a named query.
        /// </summary>
        /// <param name="QueryName">Name to be used to identify this query in later calls on the QueryXXX functions.</param>
        /// <param name="SelectString">Query string.</param>
        /// <param name="DatabaseName">Optional. The database to run the query on.</param>
        /// <returns>The driver name for the machine</returns>
        [DispId(26)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string CreateQuery([In][MarshalAs(UnmanagedType.BStr)] string QueryName, [In][MarshalAs(UnmanagedType.BStr)] string SelectString, [Optional][MarshalAs(UnmanagedType.BStr)] string DatabaseName);

        /// <summary>
        /// Moves a query to its next record.
        /// </summary>
        /// <param name="QueryName">The name passed in the QueryName parameter of the CreateQuery method.</param>
        /// <returns>The result code of the operation.</returns>
        [DispId(28)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Error)]
        int QueryNext([In][MarshalAs(UnmanagedType.BStr)] string QueryName);

        /// <summary>
        /// Indicates the end of query file.
        /// </summary>
        /// <param name="QueryName">The name passed in the QueryName parameter of the CreateQuery method.</param>
        /// <returns>True if the end of the record has been reached.</returns>
        [DispId(6)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        bool QueryEof([In][MarshalAs(UnmanagedType.BStr)] string QueryName);

        /// <summary>
        /// Moves a query to its first record.
        /// </summary>
        /// <param name="QueryString">The name passed in the QueryName parameter of the CreateQuery method.</param>
        /// <returns>The result code of the operation.</returns>
        [DispId(7)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Error)]
        int QueryFirst([In][MarshalAs(UnmanagedType.BStr)] string QueryString);

        /// <summary>
        /// Executes SQL.
        /// </summary>
        /// <param name="SQL">The statement to execute</param>
        /// <param name="Database">Optional. The database to run the statement on. </param>
        /// <returns>The result code of the operation.</returns>
        [DispId(8)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Error)]
        int ExecSql([In][MarshalAs(UnmanagedType.BStr)] string SQL, [Optional][MarshalAs(UnmanagedType.BStr)] string Database);

        /// <summary>
        /// Returns a field value from the current record of a query.
        /// </summary>
        /// <param name="QueryName">The name passed in the QueryName parameter of the CreateQuery method.</param>
        /// <param name="FieldName">The name of a field in the query.</param>
        /// <returns>The value at the given location.</returns>
        [DispId(9)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string QueryField([In][MarshalAs(UnmanagedType.BStr)] string QueryName, [In][MarshalAs(UnmanagedType.BStr)] string FieldName);

        /// <summary>
        /// Returns a string of HTML for a specified view and a query.
        /// </summary>
        /// <param name="ObjectName">The name of a view</param>
        /// <param name="QueryName">The name passed in the QueryName parameter of the CreateQuery method.</param>
        /// <returns>String of HTML.</returns>
        [DispId(10)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string GetViewHTMLFromQuery([In][MarshalAs(UnmanagedType.BStr)] string ObjectName, [In][MarshalAs(UnmanagedType.BStr)] string QueryName);

        /// <summary>
        /// Returns information from a context string.
        /// </summary>
        /// <param name="Context">An EntityName or a partial match to an EntityName.</param>
        /// <param name="FieldName">The requested context field.</param>
        /// <param name="QueryName">Optional. The name of a query.</param>
        /// <returns>A string of context information.</returns>
        [DispId(11)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string GetContextInfo([In][MarshalAs(UnmanagedType.BStr)] string Context, [In][MarshalAs(UnmanagedType.BStr)] string FieldName, [Optional][MarshalAs(UnmanagedType.BStr)] string QueryName);

        /// <summary>
        /// Returns the URL needed to call an action.
        /// </summary>
        /// <param name="Action">
        /// Identifies the name of the action to be called.
        /// </param>
        /// <returns>
        /// A URL pointing to the specified action.
        /// </returns>
        [DispId(13)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string Url([In][MarshalAs(UnmanagedType.BStr)] string Action);

        /// <summary>
        /// Creates a button within the server output.
        /// </summary>
        /// <param name="Caption">The text to appear on the button.</param>
        /// <param name="ImageName">The image file to use to draw the image</param>
        /// <param name="Url">The URL to call when clicking on the button.</param>
        /// <param name="PermissionsEntity">Optional. The entity whose permissions apply to the button.</param>
        /// <param name="PermissionsType">Optional. The type of permission required.</param>
        /// <param name="Target">Optional. The frame or window to direct output to.</param>
        /// <returns>HTML for a button.</returns>
        [DispId(14)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string Button([In][MarshalAs(UnmanagedType.BStr)] string Caption, [In][MarshalAs(UnmanagedType.BStr)] string ImageName, [In][MarshalAs(UnmanagedType.BStr)] string Url, [In][Optional][MarshalAs(UnmanagedType.BStr)] string PermissionsEntity, [In][Optional][MarshalAs(UnmanagedType.BStr)] string PermissionsType, [In][Optional][MarshalAs(UnmanagedType.BStr)] string Target);

        /// <summary>
        /// Returns a string of HTML for editing using a view.
        /// </summary>
        /// <param name="ObjectName">A view name.</param>
        /// <param name="BeenThere">Optional. The name of a variable a view uses to test whether this is entry or exit.</param>
        /// <returns>String of HTML.</returns>
        [DispId(15)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string GetEditHTML([In][MarshalAs(UnmanagedType.BStr)] string ObjectName, [Optional][MarshalAs(UnmanagedType.BStr)] string BeenThere);

        /// <summary>
        /// Returns a string of HTML for editing the result of a query.
        /// </summary>
        /// <param name="ObjectName">A view name.</param>
        /// <param name="QueryName">A Query name.</param>
        /// <param name="BeenThere">Optional. The name of a variable a view uses to test whether this is entry or exit.</param>
        /// <returns>String of HTML.</returns>
        [DispId(16)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string GetEditHTMLFromQuery([In][MarshalAs(UnmanagedType.BStr)] string ObjectName, [In][MarshalAs(UnmanagedType.BStr)] string QueryName, [In][Optional][MarshalAs(UnmanagedType.BStr)] string BeenThere);

        /// <summary>
        /// Returns the caption for a group that is using a Box as its style.
        /// </summary>
        /// <param name="Code">An identifier for the group.</param>
        /// <returns>The caption for a Group using a Box as its style. The caption is returned as a string of HTML.</returns>
        [DispId(12)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string BoxCaption([In][MarshalAs(UnmanagedType.BStr)] string Code);

        /// <summary>
        /// Starts a table.
        /// </summary>
        /// <param name="Extra">Optional, extra content inserted into the Table tag.</param>
        /// <returns>String of HTML.</returns>
        [DispId(17)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string StartTable([Optional][MarshalAs(UnmanagedType.BStr)] string Extra);

        /// <summary>
        /// Ends a table.
        /// </summary>
        /// <returns>String of HTML.</returns>
        [DispId(18)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string EndTable();

        /// <summary>
        /// Returns a string of HTML for column headings.
        /// </summary>
        /// <param name="ObjectName">An object name, for a portion of HTML .</param>
        /// <returns>A string of HTML for the heading of a column.</returns>
        [DispId(19)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string BuildColumns([In][MarshalAs(UnmanagedType.BStr)] string ObjectName);

        /// <summary>
        /// Returns a string of HTML for a detail.
        /// </summary>
        /// <param name="ObjectName">An object name, for a portion of HTML.</param>
        /// <returns>A string of HTML for detail.</returns>
        [DispId(20)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string BuildValues([In][MarshalAs(UnmanagedType.BStr)] string ObjectName);

        /// <summary>
        /// Returns a string of HTML for content
        /// </summary>
        /// <param name="ObjectName">An object name, for a portion of HTML .</param>
        /// <returns>A string of HTML for the detail.</returns>
        [DispId(21)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string BuildFieldValueSet([In][MarshalAs(UnmanagedType.BStr)] string ObjectName);

        /// <summary>
        /// Generates a new mail merge document.   
        /// </summary>
        /// <param name="Database">The database to perform the mail merge for. </param>
        /// <param name="SQL">The statement to execute</param>
        /// <param name="Action">The type of document generation.</param>
        /// <param name="Use">Defines how the Template is used.</param>
        /// <param name="Save">Whether the document is saved.</param>
        /// <param name="DocLibPath">The path to the document library folder.</param>
        /// <param name="Print">Whether the document is printed.</param>
        /// <param name="TemplatePath">The path of the template.</param>
        /// <param name="NamedTemplate">Optional. The name of a template.</param>
        /// <param name="NextURL">Optional. The URL to go to on success.</param>
        /// <param name="FailURL">Optional. The URL to go to on failure.</param>
        /// <param name="NotSavedURL">Optional. The URL to open when the document has not been saved. </param>
        /// <param name="EmailSubject">Optional. The subject of the email. </param>
        /// <param name="SaveTemplateTitle">Optional. </param>
        /// <param name="SaveDocName">Optional. The name of the saved document. </param>
        /// <param name="SaveDocDir">Optional. The directory of the saved document. </param>
        /// <param name="TemplateName">Optional. The template name. </param>
        /// <returns>Result of the mail merge.</returns>
        [DispId(23)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string MailMerge([In][MarshalAs(UnmanagedType.BStr)] string Database, [In][MarshalAs(UnmanagedType.BStr)] string SQL, [In][MarshalAs(UnmanagedType.BStr)] string Action, [In][MarshalAs(UnmanagedType.BStr)] string Use, [In][MarshalAs(UnmanagedType.BStr)] string Save, [In][MarshalAs(UnmanagedType.BStr)] string DocLibPath, [In][MarshalAs(UnmanagedType.BStr)] string Print, [In][MarshalAs(UnmanagedType.BStr)] string TemplatePath, [In][Optional][MarshalAs(UnmanagedType.BStr)] string NamedTemplate, [In][Optional][MarshalAs(UnmanagedType.BStr)] string NextURL, [In][Optional][MarshalAs(UnmanagedType.BStr)] string FailURL, [In][Optional][MarshalAs(UnmanagedType.BStr)] string NotSavedURL, [In][MarshalAs(UnmanagedType.BStr)][Optional] string EmailSubject, [In][MarshalAs(UnmanagedType.BStr)][Optional] string SaveTemplateTitle, [In][MarshalAs(UnmanagedType.BStr)][Optional] string SaveDocName, [In][MarshalAs(UnmanagedType.BStr)][Optional] string SaveDocDir, [In][MarshalAs(UnmanagedType.BStr)][Optional] string TemplateName);

        /// <summary>
        /// Attempts to log a User in.
        /// </summary>
        /// <param name="LogonID">The ID to attempt to log in with.</param>
        /// <param name="Password">The password to log in with.</param>
        /// <returns>Any text the operation returns.</returns>
        [DispId(29)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string Logon([In][MarshalAs(UnmanagedType.BStr)] string LogonID, [In][MarshalAs(UnmanagedType.BStr)] string Password);

        /// <summary>
        /// Checks whether a value is in a valid format.
        /// </summary>
        /// <param name="InValue">The value to check.</param>
        /// <returns>Any text the operation returns.</returns>
        [DispId(56)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string CheckFormat([In][MarshalAs(UnmanagedType.BStr)] string InValue);

        /// <summary>
        /// Returns the value of a user option. 
        /// </summary>
        /// <param name="OptionName">The option name.</param>
        /// <returns>The option value.</returns>
        [DispId(37)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [SpecialName]
        [return: MarshalAs(UnmanagedType.BStr)]
        string get_UserOption([In][MarshalAs(UnmanagedType.BStr)] string OptionName);

        /// <summary>
        /// Sets a User Option to a given value
        /// </summary>
        /// <param name="OptionName">The option name.</param>
        /// <param name="Value">The option value to be set.</param>
        [DispId(37)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [SpecialName]
        void set_UserOption([In][MarshalAs(UnmanagedType.BStr)] string OptionName, [In][MarshalAs(UnmanagedType.BStr)] string Value);

        /// <summary>
        /// Opens the reports. 
        /// </summary>
        /// <param name="QueryString">Your Query String. </param>
        /// <param name="ContentString">Your Content String. </param>
        /// <param name="UserAgent">The remote system's User agent.</param>
        /// <param name="Accept">The remote system's Accept header.</param>
        /// <returns>
        /// The valbeRenReportBlock to run the reports.
        /// </returns>
        [DispId(34)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Interface)]
        valbeRenReportBlock OpenReports([In][MarshalAs(UnmanagedType.BStr)] string QueryString, [In][MarshalAs(UnmanagedType.BStr)] string ContentString, [In][MarshalAs(UnmanagedType.BStr)] string UserAgent, [In][MarshalAs(UnmanagedType.BStr)] string Accept);

        /// <summary>
        /// Gets the top frame for a custom entity. 
        /// </summary>
        /// <param name="EntityName">Identifies the entity.</param>
        /// <returns>String of HTML.</returns>
        [DispId(33)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string GetCustomEntityTopFrame([In][MarshalAs(UnmanagedType.BStr)] string EntityName);

        /// <summary>
        /// Set the Context
        /// </summary>
        /// <param name="EntityName">Entity Name.</param>
        /// <param name="EntityId">Optional. The primary id of the record of the entity</param>
        [DispId(38)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void SetContext([In][MarshalAs(UnmanagedType.BStr)] string EntityName, [In][Optional] int EntityId);

        /// <summary>
        /// Convert between different currencies
        /// </summary>
        /// <param name="AValue">Value to be converted</param>
        /// <param name="AFromCurr">Convert from this currency</param>
        /// <param name="AToCurr">Convert to this currency</param>
        /// <returns>Converted Value</returns>
        [DispId(35)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string ConvertValue([In] double AValue, [In] int AFromCurr, [In] int AToCurr);

        /// <summary>
        /// Manual running of the Background Process 'Escalation Service'
        /// </summary>
        [DispId(40)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void RunEscalationService();

        /// <summary>
        /// Create Search Index Complete
        /// </summary>
        /// <returns>The result of the operation.</returns>
        [DispId(42)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        int CreateSearchIndex();

        /// <summary>
        /// Launches the integration.
        /// </summary>
        /// <param name="ShouldWait">Whether to wait for the integration to finish.</param>
        [DispId(301)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void LaunchCRMIntegration([In] bool ShouldWait);
    }
}
