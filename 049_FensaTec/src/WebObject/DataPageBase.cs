using System;
using System.Collections.Generic;
using _RES = Sage.Captions;
using myWeb = FensaTec.WebObject.Web;
using FensaTec.Utils;
using FensaTec.HTML;
using FensaTec.Controls;
using FensaTec.Data;
using FensaTec.Errors;
using FensaTec.Wrapper;
using FensaTec.UI;
using Sage;

namespace FensaTec.WebObject
{
	/// <summary>
	/// Base class for datapages WebObjects. Datapages are screens in CRM that make use of Entries in a screen, a screen in CRM can contain many Entries sets. 
	/// </summary>
	/// <remarks>
	/// <p> This class inherits from <see cref="FensaTec.WebObject.Web"/>.
	/// It contains all the methods and properties for the Entries.
	/// </p>
	/// <para>
	/// This class must be inherited.
	/// </para>
	/// </remarks>
	public abstract class DataPageBase : Web
	{
		/// <summary>Indicate if this datapage will use the workflow.</summary>
		private bool _useWorkFlow;

		/// <summary>Indicate if this datapage will use entity tabs</summary>
		private bool _useEntityTabs;

		/// <summary>The data territory of the record.</summary>
		int _territoryId;

		/// <summary>The user who created the record.</summary>
		int _createdByUserId;

		/// <summary>The team that the record is allocated to.</summary>
		int _assignedToTeamId;

		/// <summary>The user that the record is allocated to.</summary>
		int _assignedToUserId;

		/// <summary>The ID of the record represented by this data page.</summary>
		private int _id = -1;

		/// <summary>
		/// When false, BuildContents skips the tab bar and shows only the title as a tab head, and
		/// only if Title is not null.
		/// </summary>
		private bool _useTabs = true;

		/// <summary>The title of this datapage</summary>
		private string _title;

		/// <summary>An array of Entries.</summary>
		private List<EntryGroup> _entryGroups = new List<EntryGroup>( 3 );

		/// <summary>The datapage type to pass to the backend to trigger a specific page or record</summary>
		protected internal string _dataPageType = "";

		/// <summary>Method called when the object is called in edit mode</summary>
		public string EditMethod = "RunDataPageEdit";

		/// <summary>
		/// Default constructor for this object.
		/// </summary>
		/// <param name="entityName">the name of the entity of the datapage.</param>
		/// <param name="idField">the name of the idfield of the datapage.</param>
		public DataPageBase( string entityName, string idField )
		{
			// These two are required by BuildContents, which looks the record up with "IdField =
			// Id" in EntityName.
			EntityName = entityName;
			IdField = idField;
		}

		/// <summary>
		///  constructor for this object, it add a default entrygroup
		/// </summary>
		/// <param name="entityName">the name of the entity of the datapage.</param>
		/// <param name="idField">the name of the idfield of the datapage.</param>
		/// <param name="screenName">the title of the group created</param>
		public DataPageBase( string entityName, string idField, string screenName )
			: this( entityName, idField )
		{
			// A null or empty screen name leaves the page with no entry group, so one must be
			// added later or nothing is rendered.
			if( screenName != null && screenName != "" )
			{
				//add the first entrygroup in the datapage
				AddEntryGroup( screenName , ""  );
			}
		}

		/// <summary>
		/// get or set the use of workflow
		/// </summary>
		public bool UseWorkflow
		{
			get
			{
				return _useWorkFlow;
			}
			set
			{
				_useWorkFlow = value;
			}
		}

		/// <summary>
		/// get or set the use of tabs
		/// </summary>
		public bool UseTabs
		{
			get
			{
				return _useTabs;
			}
			set
			{
				_useTabs = value;
			}
		}

		/// <summary>
		/// get or set the title
		/// </summary>
		public string Title
		{
			get
			{
				return _title;
			}
			set
			{
				_title = value;
			}
		}

		/// <summary>
		/// get or set the user of entity tabs
		/// </summary>
		public bool UseEntityTabs
		{
			get
			{
				return _useEntityTabs;
			}
			set
			{
				_useEntityTabs = value;
			}
		}

		/// <summary>
		/// get or set the ID of the entity displayed in the datapage
		/// </summary>
		public int Id
		{
			get
			{
				// -1 means not yet resolved, so the request field is parsed lazily once; a missing
				// or non-numeric value leaves it at -1, and the lookup is retried on the next
				// read.
				if( _id == -1 && !Int32.TryParse( Dispatch.EitherField( ContentIdField ), out _id ) )
				{
					// TryParse writes 0 on failure, so -1 is restored to keep "unknown" distinct
					// from record 0.
					_id = -1;
				}
				return _id;
			}
			// Setting a value other than -1 stops the getter from reading the request.
			set
			{
				_id = value;
			}
		}

		/// <summary>
		/// get the list of Entry groups
		/// </summary>
		public List<EntryGroup> EntryGroups
		{
			get
			{
				return _entryGroups;
			}
		}

		/// <summary>
		/// Gets the territory ID assigned object.
		/// </summary>
		public int TerritoryId
		{
			get
			{
				return _territoryId;
			}
		}

		/// <summary>
		/// Gets the user that created the object.
		/// </summary>
		public int CreatedByUserId
		{
			get
			{
				return _createdByUserId;
			}
		}

		/// <summary>
		/// Gets the user id the object has been allocated to.
		/// </summary>
		public int AssignedToUserId
		{
			get
			{
				return _assignedToUserId;
			}
		}

		/// <summary>
		/// Gets the team id that the object is allocated to.
		/// </summary>
		public int AssignedToTeamId
		{
			get
			{
				return _assignedToTeamId;
			}
		}

		/// <summary>
		/// Use owner fields to set the security context
		/// </summary>
		private void SetSecurityContext( Record thisRec )
		{

			// The table info is dereferenced before the null check further down, so a null result
			// throws here, not inside that check.
			TableInfo EntityInfo = Metadata.GetTableInfo( EntityName );

			// if entity doesn't correspond to a database table we can't set permissions on it
			if( !EntityInfo.PrimaryTable )
				return;

			// A missing record is reported as a permission error rather than silently leaving the
			// owner fields at 0.
			if( thisRec == null || thisRec.Eof() )
				throw new Exception( Metadata.GetTranslation( _RES.sFam_Errors, _RES.sCap_RecNotFoundNoSecuityPermission ) );

			if( EntityInfo != null )
			{

				// Each owner field is read only if the entity defines it; fields the entity lacks
				// stay 0.
				if( EntityInfo.UserField != "" )
				{
					_assignedToUserId = thisRec.GetFieldAsInt( EntityInfo.UserField );
				}

				if( EntityInfo.TeamField != "" )
				{
					_assignedToTeamId = thisRec.GetFieldAsInt( EntityInfo.TeamField );
				}

				if( EntityInfo.Prefix != "" )
				{
					// Territory and creator columns follow the entity prefix, e.g. prefix "Comp"
					// gives "Comp_SecTerr" and "Comp_CreatedBy".
					_territoryId = thisRec.GetFieldAsInt( EntityInfo.Prefix + "_SecTerr" );
					_createdByUserId = thisRec.GetFieldAsInt( EntityInfo.Prefix + "_CreatedBy" );
				}
			}
		}

		private VerticalPanel getDefaultVerticalPanel()
		{
			VerticalPanel vp = new VerticalPanel();
			vp.AddAttribute( "WIDTH", "100%" );

			return vp;
		}
		private HorizontalPanel getDefaultHorizontalPanel()
		{
			HorizontalPanel hp = new HorizontalPanel();
			// These attributes overwrite any earlier value of the same name, so each new row panel
			// starts with the same table layout.
			hp.AddAttribute( "CELLPADDING" , "0" );
			hp.AddAttribute( "CELLSPACING" , "4" );
			hp.AddAttribute( "WIDTH" , "100%" );
			hp.AddAttribute( "STYLE" , "padding-bottom: 10;" );
			return hp;
		}



		/// <summary>
		/// Add a blank EntryGroup to this form.
		/// </summary>
		public EntryGroup AddEntryGroup( string entryGroupName)
		{
			// Title is empty, and new groups always start a new row with one row and one column.
			return AddEntryGroup( entryGroupName, true, 1, 1, "" );
		}

		/// <summary>
		/// Add a blank entryGroup to this form and give it a name.
		/// </summary>
		/// <param name="title">Title for this entryGroup</param>
		/// <returns>Returns the configured EntryGroup</returns>
		public EntryGroup AddEntryGroup( string entryGroupName, string title )
		{
			return AddEntryGroup( entryGroupName, true, 1, 1, title );
		}

		/// <summary>
		/// Add a blank entryGroup to this form and give it a name and a title.
		/// </summary>
		/// <param name="entryGroupName">Name for this entryGroup</param>
		/// <param name="title">Title for this entryGroup</param>
		/// <param name="newLine">Flag to indicate if a new html table is to be created for this entryGroup</param>
		/// <param name="rows">Number of rows for this entryGroup</param>
		/// <param name="cols">Number of cols for this entryGroup</param>
		/// <returns>Returns the configured EntryGroup</returns>
		public EntryGroup AddEntryGroup( string entryGroupName, bool newLine, int rows, int cols, string title )
		{
			// Groups are kept in insertion order, which is the order ToUIObject lays them out.
			EntryGroup eg = new EntryGroup( entryGroupName );

			eg.NewLine = newLine;
			
			eg.Rows = rows;
			eg.Cols = cols;

			eg.Title = title;
			

			_entryGroups.Add( eg );
			
			return eg;
		}


		/// <summary>
		/// <p>Assembles Url for a datapage.  This function sets the dataPage ID and sets the function name to trigger a datapage based.</p>
		/// </summary>
		/// <comment>Because the net, comobject functions are in a different order this needs to be handled separately for .net.</comment>
		public override string Url( string action )
		{
			string strUrl = CRMWrapper.ICrmWebPage.Url( action );

			// The id parameter is added with a positive Id, or else with whatever the current
			// request holds for that field.
			if( ContentIdField != "" )
			{
				strUrl += "&" + ContentIdField + "=";

				if( Id > 0 )
				{
					strUrl += Convert.ToString( Id );
				}
				else
				{
					strUrl += Content( ContentIdField );
				}
			}

			// The func marker is appended last, after any id parameter, so it is always the final
			// query parameter.
			strUrl += "&func=datapageurl" ;
			return strUrl;
		}

		/// <summary>
		/// Get a specific entry group by its name.
		/// </summary>
		/// <param name="entryGroupName">name of the entry group.</param>
		public EntryGroup GetEntryGroupByName( string entryGroupName )
		{
			// Matches on Title, not the name given to the constructor, and returns the first
			// match; null if none.
			foreach( EntryGroup eg in _entryGroups )
				if( eg.Title == entryGroupName )
					return eg;
			return null;
		}

		/// <summary>
		/// Converts all entry groups into a UIObject
		/// </summary>
		/// <returns>VerticalPanel that holds all Entry Groups</returns>
		public virtual VerticalPanel ToUIObject()
		{
			//this vertical panel will hold all our EntryGroup horizontal panels
			VerticalPanel allEntryGroups = getDefaultVerticalPanel();

			// Groups share a row until one with NewLine set starts another; e.g. flags true,
			// false, true give rows [1,2] and [3].
			HorizontalPanel newEntryGroup = getDefaultHorizontalPanel();

			foreach( EntryGroup eg in _entryGroups )
			{
				//if we found a new line entry group then start a new html table.
				if( eg.NewLine == true && newEntryGroup.Count > 0)
				{
					allEntryGroups.Add( newEntryGroup );
					newEntryGroup = getDefaultHorizontalPanel();
				}

				newEntryGroup.Add( eg );
			}

			// Skips the empty panel when there are no groups, so no empty table is emitted.
			if( newEntryGroup.Count > 0 )
				allEntryGroups.Add( newEntryGroup );

			return allEntryGroups;
		}


		/// <summary>
		/// Build the page.
		/// </summary>
		public override void BuildContents()
		{
			try
			{

				// Entity tabs are chosen only when tabs are on; otherwise only the title tab head
				// is shown.
				if( UseTabs )
				{
			
					if( UseEntityTabs )
					{
						GetTabs( EntityName );
					}
					else
					{
						GetTabs();
					}
				}
				else
				{
					if( _title != null )
						//Add a title for the tabs
						CRMWrapper.ICrmWebPage.AddTabHead( _title );
				}
				
				if( BodyContents.Length > 0 )
					AddContent( BodyContents.ToString() );
				AddContent( HTML.Form() );
				AddContent( HTML.InputHidden( "HiddenMode", "" ) );
				// The hidden page type is posted back so the server can route the next request to
				// the same kind of page.
				AddContent( HTML.InputHidden( "HiddenDataPageType", _dataPageType ) );

				//check if there is already one record fill already with something
				Record rec = null;

				try
				{
					
					rec = null;

                    // The record is loaded only on the first visit with a known Id; on a postback
                    // the groups are filled from defaults unless already filled.
                    if ( ( Id > 0 ) && ( !BeenThere ) )
					{
						rec = FindRecord( EntityName, IdField + " = " + Convert.ToString( Id ) );
						// Must run before filling, since it throws when the record is missing and
						// so stops an empty form being shown.
						SetSecurityContext( rec );
					}

					// A group keeps its own mode only if it was set explicitly; otherwise it
					// inherits the page mode.
					foreach( EntryGroup eg in _entryGroups )
					{
						//use the mode of the datapage unless the entry group has its own mode
						if( ! eg.ModeUpdated )
							eg.Mode = this.Mode;

						//if the entry group hasn't been filled with anything already
						if( ! eg.hasRecord )
						{
							if( Id > 0 && rec != null )
							{
								//fill the entry group with a specifig recordId
								eg.Fill( rec );
							}
							else
							{
								//fill the entry group with the default values
								eg.Fill( DataSource.FromDefault );
							}
						}

					}
					// The groups are laid out only after all are filled, and the form is closed
					// after them so every field is posted with it.
					AddContent( ToUIObject( ) );
					

					
					AddContent( "</form>" );
				}
				finally
				{
					
					rec = null;
				}
			}
			catch( FensaTecException ex )
			{
				CRMWrapper.LogDotNetErrorMessage( "DataPageBase", "BuildContents", ex.Message );
				// CRM errors are logged and rethrown as they are; any other error is wrapped in a
				// FensaTecException below.
				throw ex;
			}
			catch( Exception e )
			{
				CRMWrapper.LogDotNetErrorMessage( "DataPageBase", "BuildContents", e.Message );
				throw new FensaTecException( _RES.sCap_DotNetBuildError, e );
			}
		}
	}
}
