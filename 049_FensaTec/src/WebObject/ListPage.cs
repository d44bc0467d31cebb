/*
 * Builds a list page made of an optional tab bar, a filter form and a results grid. The grid's
 * filter is assembled from the filter form's search SQL, an optional context key condition and a
 * deleted-rows condition. The filter form and grid are created lazily from the box and list names
 * given to the constructor, and are null when those names are empty. BuildContents does all the
 * work in one call, logging any failure before rethrowing it.
 */
using System;
using FensaTec.Controls;
using FensaTec.Data;
using FensaTec.Errors;
using FensaTec.Utils;
using FensaTec.Wrapper;
using Sage;

namespace FensaTec.WebObject
{
	public class ListPage : Web
	{
        private string _filterBoxName = "";
        private string _listName="";
        private string _deleteSql;
        private string _filterByField = "";
        private bool _useTabs = true;
        private bool _useEntityTabs = false;
        private bool _useWorkflow=false;
        private EntryGroup _filterScreen;
        private List _resultsGrid;
        private int _filterByContextId;

        public ListPage(string entityName, string listName, string filterBoxName) 
        {
            _listName =listName;
            _filterBoxName = filterBoxName;
            EntityName = entityName;

            // With a table prefix, the default condition hides soft-deleted rows: a prefix of
            // "comp" gives "comp_Deleted IS NULL".
            if(EntityName != "")
            {
                TableInfo tInfo = Metadata.GetTableInfo(EntityName);
                if(tInfo.Prefix != "")
                {
                    DeleteSql = tInfo.Prefix + "_Deleted IS NULL";
                }
            }
        }

        public string FilterBoxName 
        {
            set{_filterBoxName = value;}
            get{return _filterBoxName;}
        }

        public string ListName 
        {
            set{_listName = value;}
            get{return _listName;}
        }

        public string DeleteSql
        {
            set{_deleteSql = value;}
            get
            {
                // Null only when nothing has been set, for example for a table with no prefix. The
                // default is computed once through the setter, so an empty result stays empty and
                // is not computed again.
                if(_deleteSql == null)
                {
                    DeleteSql = "";

                    if(EntityName != "")
                    {
                        TableInfo tInfo = Metadata.GetTableInfo(EntityName);
                        if(tInfo.Prefix != "")
                        {
                            DeleteSql = tInfo.Prefix + "_Deleted IS NULL";
                        }
                    }
                }

                return _deleteSql;
            }
        }

        public bool UseTabs 
        {
            set{_useTabs = value;}
            get{return _useTabs;}
        }

        public bool UseEntityTabs 
        {
            set{_useEntityTabs = value;}
            get{return _useEntityTabs;}
        }

        [Obsolete("This property will not change the class behavior")]
        public bool UseWorkflow
        {
            set{_useWorkflow = value;}
            get
            { 
                // Reports false whenever no entity name is set, whatever value was stored.
                if(EntityName == "")
                    return false;
                else
                    return _useWorkflow;
            }
        }
        
		[Obsolete("Use the property FilterScreen")]
		public EntryGroup SearchScreen 
		{
			set{ }
			get{return FilterScreen; }
		}

        public EntryGroup FilterScreen
        {
            get
            {
                // Cached after the first successful build. With an empty FilterBoxName nothing is
                // cached, and null is returned on every read.
                if(_filterScreen == null)
                {
                    if((FilterBoxName != ""))
                    {
                        _filterScreen = new EntryGroup(FilterBoxName);
                    }else
                    {
                        return null;
                    }
                }
                return _filterScreen;
            }
        }

        public List ResultsGrid
        {
            get
            {
                if(_resultsGrid == null)
                {
                    // Works like FilterScreen: the grid is built from ListName once, and the
                    // property returns null while ListName is empty.
                    if(ListName!="")
                    {
                        _resultsGrid = new List(ListName);
                    }else
                    {
                        return null;
                    }
                }
                return _resultsGrid;
        
            }
        }

        public string  FilterByField 
        {
            set{_filterByField = value;}
            get{return _filterByField;}
        }

        public int FilterByContextId
	    {
		    set{ _filterByContextId = value; }
		    get{ return _filterByContextId; }
	    }

        /// <summary>
        /// Adds the New button only for users with insert rights on the entity. Its URL points at
        /// RunDataPageNew in ThisDotNetDll.
        /// </summary>
        public virtual void AddNewButton()
        {
            if(CurrentUser.HasRights(PermissionType.Insert, EntityName))
            {
                String url = this.UrlDotNet(
						    this.ThisDotNetDll, 
						    "RunDataPageNew");
                AddUrlButton("New", "new.gif", url);
            }
        }

		[Obsolete("This method isn't necessary when use the constructor ListPage(entityName,listName,filterBoxName)")]
		public override void PreBuildContents() 
        {
        }

        public override void BuildContents()
        {
			try 
			{
                if(UseTabs)
                    if(UseEntityTabs )
                        GetTabs(EntityName);
                    else
                        GetTabs();

                AddContent(HTML.Form(432, (int)Mode));
                
                // The filter box is shown without its caption.
                FilterScreen.Title = "";

                // The form is rendered before its search SQL is read, and the filter button is
                // attached to that rendered HTML.
                string resultsHTML = FilterScreen.GetHtmlInEditMode(DataSource.FromContent);
                AddFilterButton(resultsHTML);

                string sql = FilterScreen.GetSqlForSearch();
                
                // The context filter needs both a field and a non-zero context id. The id is
                // mapped through Keys: with field "x_id", if GetKey returns 5, "x_id=5" is added
                // to the SQL.
                if((FilterByField != "") && (FilterByContextId != 0))
                {
                    int KeyFilterId = Keys.GetKey(FilterByContextId);
                    string filter = FilterByField + "=" + Convert.ToString(KeyFilterId);
                    if(sql.Length > 0)
                        sql += " AND " + filter;
                    else
                        sql = filter;
                }

                // When joined to other conditions, the deletion condition is put in parentheses:
                // "a=1" plus "comp_Deleted IS NULL" gives "a=1 AND (comp_Deleted IS NULL)". With
                // no other condition it stands alone without parentheses.
                if(DeleteSql != "")
                {
                    if(sql.Length > 0)
                        sql += " AND (" + DeleteSql + ")";
                    else
                        sql = DeleteSql;
                }
                    
                ResultsGrid.Filter = sql;

                AddContent(ResultsGrid);
                
                AddContent("<input type=hidden name=HiddenMode>");
                AddContent("<input type=hidden name=\"_HIDDEN_BEENTHERE\" value=\"432\">");
                
                AddNewButton();
			} 
			catch(FensaTecException e) 
			{
				CRMWrapper.LogDotNetErrorMessage("ListPage", "BuildContents", e.Message);
				throw e;
			} 
			catch(Exception e) 
			{
				// Exceptions of other types are logged, then wrapped in a FensaTecException with
				// the build-error caption.
				CRMWrapper.LogDotNetErrorMessage("ListPage","BuildContents", e.Message);
				throw new FensaTecException(Captions.sCap_DotNetBuildError, e);
            }
        }
    }
}
