/*
 * Builds a CRM find page: a search screen above a results list, with optional Search, Clear and
 * New buttons and optional saved searches. BuildContents fills the screen from defaults or from
 * posted content depending on Mode, turns the entered criteria into an SQL filter, adds a
 * deleted-record condition and hands the filter to the results grid. The buttons write a Mode
 * value into a hidden HiddenMode form field before submitting. The saved-search object is fetched
 * when SavedSearch is switched on and released in the finalizer.
 */
using System;
using System.Runtime.InteropServices;
using System.Web;
using FensaTec.Wrapper;
using FensaTec.Errors;
using FensaTec.Controls;
using FensaTec.Blocks;
using FensaTec.Utils;
using FensaTec.HTML;
using FensaTec.UI;
using Sage;

namespace FensaTec.WebObject
{
    public class SearchPage : Web
    {
        //Private members
        private bool _showDeletedFields = false;
        private bool _newButton = false;
        private bool _useSavedSearch = false;

        private Controls.List _resultsGrid;
        private Controls.EntryGroup _searchScreen;
        /// <summary>
        /// Host saved-search object; it is set only while SavedSearch is true and is released in
        /// the finalizer if it is a COM object.
        /// </summary>
        ICrmSavedSearch _savedSearch;

        private string _searchBoxName = "";
        private string _listName = "";

        private bool _searchButton = true;
        private bool _clearButton = true;

        /// <summary>
        /// Holds the TargetAction request field and is refreshed each time isSavedSearch is read.
        /// </summary>
        private string _savedSearchTargedAction = "";

        #region Initialization

        /// <summary>
        /// Mode defaults to Clear, so a first visit shows an empty search screen with no results;
        /// the grid and screen are created here from the given names and are never replaced.
        /// </summary>
        public SearchPage(string searchBoxName, string listName)
        {
            _modeDefault = Sage.Mode.Clear;
            _listName = listName;
            _searchBoxName = searchBoxName;

            _resultsGrid = new FensaTec.Controls.List(this.ListName);
            _searchScreen = new FensaTec.Controls.EntryGroup(this.SearchBoxName);
        }

        /// <summary>
        /// Releases the saved search's COM reference; any failure, including one raised while
        /// logging it, is caught so the finalizer never throws.
        /// </summary>
        ~SearchPage()
        {
            try
            {
                if (_savedSearch != null) { if (System.Runtime.InteropServices.Marshal.IsComObject(_savedSearch)) Marshal.ReleaseComObject(_savedSearch); }

            }
            catch (Exception e)
            {
                try { CRMWrapper.LogDotNetErrorMessage("SearchPage", "Destructor", e.Message); } catch (Exception) { }
            }
        }
        #endregion
        #region Public Properties

        public string SearchBoxName { get { return _searchBoxName; } }

        public string ListName { get { return _listName; } }

        public bool ShowDeletedFields
        {
            get { return _showDeletedFields; }
            set { _showDeletedFields = value; }
        }

        public Controls.List ResultsGrid { get { return _resultsGrid; } }

        public Controls.EntryGroup SearchScreen { get { return _searchScreen; } }

        public bool NewButton
        {
            get { return _newButton; }
            set { _newButton = value; }
        }

        public bool SearchButton
        {
            get { return _searchButton; }
            set { _searchButton = value; }
        }

        public bool ClearButton
        {
            get { return _clearButton; }
            set { _clearButton = value; }
        }

        public bool SavedSearch
        {
            get { return _useSavedSearch; }
            set
            {
                // Turning this on asks the host page for a saved-search object bound to the
                // results grid's list, which the constructor has already created; turning it off
                // only clears the reference.
                _useSavedSearch = value;
                if (_useSavedSearch)
                {
                    _savedSearch = CRMWrapper.ICrmWebPage.getSavedSearch(this.ResultsGrid.getIList);
                }
                else
                { _savedSearch = null; }
            }
        }

        public bool isSavedSearch
        {
            get
            {
                // Reading this property has a side effect: it stores the TargetAction field for
                // later comparisons. A null or empty value counts as no saved-search action.
                _savedSearchTargedAction = this.Dispatch.EitherField("TargetAction");

                if (_savedSearchTargedAction != null &&  _savedSearchTargedAction.Length > 0)
                {
                    return true;
                }                

                return false;
            }
        }

        #endregion
        #region Methods

        public virtual void AddClearButton()
        {
            if (ClearButton)
            {
                // Clear writes the numeric value of Mode.Clear into the hidden HiddenMode field
                // before submitting, and Search writes Mode.Save in the same way.
                string onClick = "javascript:document.EntryForm.HiddenMode.value=" + Convert.ToString((int)Mode.Clear) + ";";
                AddSubmitButton("Clear", "Clear.gif", onClick);
            }
        }

        public virtual void AddSearchButton()
        {
            if (SearchButton)
            {
                string onClick = "javascript:document.EntryForm.HiddenMode.value=" + Convert.ToString((int)Mode.Save) + ";";
                AddSubmitButton("Search", "Search.gif", onClick);
            }
        }

        public virtual void AddNewButton()
        {
            if (NewButton)
            {
                // The New button is shown only when the user has insert rights on the page's
                // entity; without them an error is added to the page instead.
                if (CurrentUser.HasRights(PermissionType.Insert, this.EntityName))
                {
                    AddUrlButton("New", "New.gif", UrlDotNet(ThisDotNetDll, "RunDataPageNew"));
                }
                else
                {
                    AddError("No Insert rights for: " + this.EntityName);
                }
            }
        }

        public override void BuildContents()
        {
            try
            {
                // If validation fails, the build stops and nothing is added.
                if (!Validate()) { return; }

                SetContext("FIND");

                AddContent(HTML.Form());

                if (SearchScreen.Title == "")
                {
                    SearchScreen.Title = Metadata.GetTranslation(Sage.Captions.sFam_Button, Sage.Captions.sCap_TabSearch);
                }

                if (this.SavedSearch)
                {
                    // isSavedSearch must be evaluated first in this test so that
                    // _savedSearchTargedAction holds the current request's action before it is
                    // compared with Retrieve.
                    if (isSavedSearch && _savedSearchTargedAction == "Retrieve")
                    {
                        this.BeenThere = true;
                        // Retrieval runs before the screen is filled below.
                        _savedSearch.ProcessSavedSearch("", "");
                    }
                }

                // In Clear mode the screen shows default values; any other mode refills it from
                // the posted content, which keeps the user's criteria.
                if (Mode == Mode.Clear)
                {
                    SearchScreen.Fill(DataSource.FromDefault);
                }
                else
                {
                    SearchScreen.Fill(DataSource.FromContent);
                }

                SearchScreen.Mode = Mode.Edit;

                VerticalPanel page = new VerticalPanel();
                page.AddAttribute("WIDTH", "100%");
                page.AddAttribute("CELLSPACING", "4");
                page.Add(SearchScreen);

                // The filter and the results grid are built only outside Clear mode.
                if (Mode != Mode.Clear)
                {
                    string strFilter = SearchScreen.GetSqlForSearch();

                    // Unless deleted rows are requested, a condition on the entity's deleted
                    // column is ANDed on. For example, the prefix "abc" turns the filter "x=1"
                    // into "x=1 AND (abc_Deleted IS NULL)" and an empty filter into "(abc_Deleted
                    // IS NULL)"; an empty prefix adds nothing.
                    if (!_showDeletedFields)
                    {
                        TableInfo tableInfo = Metadata.GetTableInfo(SearchScreen.EntityName);
                        if (tableInfo.Prefix != "")
                        {
                            if (strFilter.Length > 0) strFilter += " AND ";
                            strFilter += "(" + tableInfo.Prefix + "_Deleted IS NULL)";
                        }
                    }

                    if (this.SavedSearch && this.isSavedSearch)
                    {
                        // The filter, including the deleted-row condition, is stored only for Save
                        // or Update actions.
                        if (_savedSearchTargedAction == "Save" || _savedSearchTargedAction == "Update")
                        {
                            _savedSearch.SaveSearch(strFilter, "");
                        }
                    }
                    
                    ResultsGrid.Filter = strFilter;
                    page.Add(ResultsGrid);
                }

                if (this.SavedSearch)
                {
                    VerticalPanel savePanel = new VerticalPanel();
                    savePanel.AddAttribute("CELLSPACING", "4");

                    if (Mode != Mode.Clear)
                    {
                        // The first argument is true only after a search, outside Clear mode; the
                        // panel is attached to the search screen's title rather than to the page.
                        savePanel.Add(new HTMLString(_savedSearch.getSavedSearchHTML(true, true)));
                    }
                    else
                    {
                        savePanel.Add(new HTMLString(_savedSearch.getSavedSearchHTML(false, true)));
                    }

                    SearchScreen.AddToTitle = savePanel;
                }

                // Hidden HiddenMode field, starting at 0, that the Search and Clear button scripts
                // overwrite before submitting.
                AddContent("<input type=hidden name=HiddenMode value=0>");

                AddContent(page);

                AddSearchButton();
                AddClearButton();
                AddNewButton();

                AddContent("</FORM>");
            }
            catch (FensaTec.Errors.FensaTecException crmEx)
            {
                // Framework exceptions are logged and rethrown; any other exception is logged and
                // wrapped in a FensaTecException with the build-error caption.
                CRMWrapper.LogDotNetErrorMessage("SearchPage", "BuildContents", crmEx.Message);
                throw crmEx;
            }
            catch (Exception e)
            {
                CRMWrapper.LogDotNetErrorMessage("SearchPage", "BuildContents", e.Message);
                throw new FensaTecException(Sage.Captions.sCap_DotNetBuildError, e);
            }
        }

        [Obsolete("Use the method add top content")]
        public virtual void SetTopContent()
        {
        }

        #endregion
    }
}
