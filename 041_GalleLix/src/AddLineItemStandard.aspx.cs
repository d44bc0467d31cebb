/*
 * Lets a user pick a product group, then a product, then see that product's selling units and
 * stock locations, with each choice filling the next drop-down list on postback. Every request
 * opens an integration session with credentials from the config file and resets it in a finally
 * block. The two SelectedIndexChanged handlers each open and reset their own session before
 * repopulating. The populate methods clear their list first and rethrow errors, which reach either
 * BuildPageContent, which shows them in lb_error, or the handlers, which log and rethrow. The
 * continue button only redirects to Items.aspx.
 */
using System;
using System.Linq;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Web.UI.HtmlControls;

using Sage.Web.Services.BusinessLogic;
using Sage.Web.Services.DataObjects;
using Sage.Accounting.Stock;
using Sage.Web.Services.Framework;

public partial class FensaTec_Orders_AddLineItemStandard : System.Web.UI.Page
{
    #region Protected Members

    /// <summary>
    /// Fallback entry with value "-1", added to the location list when the chosen stock item has no
    /// locations.
    /// </summary>
    private System.Web.UI.WebControls.ListItem listItemNone = new System.Web.UI.WebControls.ListItem("--None--", "-1");

    #endregion

    #region Private Members

    /// <summary>
    /// Created on first use by CRMIntegration and kept for the life of this page instance, which
    /// serves a single request.
    /// </summary>
    private FensaTecIntegration _oCRMIntegration = null;
    /// <summary>
    /// Set by Page_Load and by each change handler, and handed back to ResetSessionContext in their
    /// finally blocks.
    /// </summary>
    private CyraliaSessionContext oSessionContext;

    #endregion

    #region Properties

    private FensaTecIntegration CRMIntegration
    {
        get
        {
            if (_oCRMIntegration == null)
            {
                // Server.MapPath(null) gives the physical folder of the current request, which is
                // passed to the integration constructor.
                _oCRMIntegration = new FensaTecIntegration(Server.MapPath(null));
            }
            return _oCRMIntegration;
        }
    }
    #endregion

    protected void Page_Load(object sender, EventArgs e)
    {
        try
        {
            lb_error.Text = string.Empty;
            // The session is opened on every request, postbacks included; the three config keys
            // supply user name, password and company, and the ASP.NET session ID identifies it.
            oSessionContext = CRMIntegration.OpenSession(ConfigurationService.GetConfigFileValue("OrderPagesUserName"), ConfigurationService.GetConfigFileValue("OrderPagesPassword"), ConfigurationService.GetConfigFileValue("OrderPagesCompanyName"), Session.SessionID);
            if (!Page.IsPostBack)
            {
                // The lists are built only on the first load; on postback they keep their items
                // through view state, and the change handlers refresh them.
                BuildPageContent();
            }
        }
        catch (Exception ex)
        {
            Logger.Error("Error in Page_Load.", ex);
            throw ex;
        }
        finally
        {
            // Runs whether or not loading failed, so the session is reset before a change handler
            // on the same postback opens it again.
            CRMIntegration.ResetSessionContext(oSessionContext, Session.SessionID);
        }
    }

    /// <summary>
    /// BuildPageContent
    /// </summary>
    private void BuildPageContent()
    {
        try
        {
            PopulateProductGroupsControl();
            // Null means no group filter, so the product list starts with every stock item.
            PopulateProductControl(null);
        }
        catch (Exception ex)
        {
            // Population errors are shown to the user instead of propagating, so the page still
            // renders with whatever lists were filled before the failure.
            lb_error.Text = ex.Message;
        }
    }

    /// <summary>
    /// PopulateProductGroupsControl
    /// </summary>
    private void PopulateProductGroupsControl()
    {
        try
        {
            dp_productFamily.Items.Clear();
            ProductFamily oProductFamily = new ProductFamily();

            // Reads change records for product groups; only create-or-update records become list
            // items, and other change types are skipped.
            Sage.Web.Services.Framework.ERPDataList _oERPDataList = oProductFamily.GetChanges(new CyraliaApplication(), null);
            foreach (Sage.Web.Services.Framework.ERPData _oERPData in _oERPDataList.DataList)
            {
                if (_oERPData.ChangeType == Sage.Web.Services.Framework.ERPChangeTypeEnum.ChangeCreateUpdate)
                {
                    // The record's description is the visible text, and its primary key is the
                    // value that dp_productFamily_SelectedIndexChanged later converts to an int.
                    string text = Convert.ToString(_oERPData.DataList[Sage.Web.Services.DataObjects.ProductGroup.CHANGE_DESCRIPTION]);
                    string val = Convert.ToString(_oERPData.DataList[Sage.Web.Services.DataObjects.ProductGroup.CHANGE_PRIMARYKEY]);
                    ListItem _oListItem = new ListItem(text, val);
                    dp_productFamily.Items.Add(_oListItem);
                }
            }
        }
        catch (Exception oException)
        {
            throw oException;
        }
    }

    /// <summary>
    /// PopulateProductControl
    /// </summary>
    private void PopulateProductControl(int? productGroupID)
    {
        try
        {
            dp_product.Items.Clear();
            Sage.Web.Services.DataObjects.StockItem oStockItem = new Sage.Web.Services.DataObjects.StockItem();

            oStockItem.GetChanges(new CyraliaApplication(), null);
            Sage.Accounting.Stock.StockItem[] _oStockItems = oStockItem.GetStockItems();
            foreach (Sage.Accounting.Stock.StockItem _oItem in _oStockItems)
            {
                // The group key is converted for every stock item, even when no group filter is
                // given.
                int _lProductGroupID = Convert.ToInt32(_oItem.ProductGroup.PrimaryKey.Value);

                // With a group ID, items of other groups are skipped: for group 3, an item in
                // group 5 is not listed; with null, every item is kept.
                if (productGroupID != null && _lProductGroupID != productGroupID) continue;

                // The stock item's primary key becomes the value that
                // dp_product_SelectedIndexChanged converts back to an int.
                ListItem _oListItem = new ListItem(_oItem.Name, _oItem.PrimaryKey.Value.ToString());

                dp_product.Items.Add(_oListItem);
            }
        }
        catch (Exception oException)
        {
            throw oException;
        }
    }

    /// <summary>
    /// PopulateSeelingUnitControl
    /// </summary>
    private void PopulateSeelingUnitControl(int? productID)
    {
        try
        {
            dp_sellingUnit.Items.Clear();
            Sage.Web.Services.DataObjects.StockItem oStockItem = new Sage.Web.Services.DataObjects.StockItem();
            // productID comes from the product list's selected value; a missing item becomes an
            // exception that the change handler logs and rethrows.
            Sage.Accounting.Stock.StockItem _oStockItem = oStockItem.GetStockItem(productID.Value);
            if (_oStockItem == null)
            {
                throw new Exception("Stock item was null.");
            }
            // One entry per unit-of-measure type, valued by that type's primary key rather than by
            // the unit's key.
            foreach (Sage.Accounting.Stock.StockItemUnitUOMType _oItem in _oStockItem.UnitUoMTypes)
            {
                ListItem _oListItem = new ListItem(_oItem.Unit.Name, _oItem.PrimaryKey.Value.ToString());
                dp_sellingUnit.Items.Add(_oListItem);
            }

            dp_location.Items.Clear();
            // One entry per bin location, labelled and valued by its warehouse.
            foreach (Sage.Accounting.Stock.BinItem _oItem in _oStockItem.Locations)
            {
                bool _bSelected = false;
                // object.Equals defers to the key's own Equals, so equal keys match even as
                // separate objects; the location in the default location's warehouse is
                // pre-selected.
                if(object.Equals(_oStockItem.DefaultLocation.Warehouse.PrimaryKey.Value, _oItem.Warehouse.PrimaryKey.Value))
                {
                    _bSelected = true;
                }
                ListItem _oListItem = new ListItem(_oItem.Warehouse.Name, _oItem.Warehouse.PrimaryKey.Value.ToString(), _bSelected);
                dp_location.Items.Add(_oListItem);
            }
            // Without locations the list would be empty, so the single --None-- entry is added
            // instead.
            if (dp_location.Items.Count < 1)
            {
                dp_location.Items.Add(listItemNone);
            }
        }
        catch (Exception oException)
        {
            throw oException;
        }
    }


    /// <summary>
    /// bt_continue_Click
    /// </summary>
    /// <param name="sender"></param>
    /// <param name="e"></param>
    protected void bt_continue_Click(object sender, ImageClickEventArgs e)
    {
        // Navigates away without storing any selection made on this page.
        Response.Redirect("Items.aspx");
    }

    /// <summary>
    /// dp_productFamily_SelectedIndexChanged
    /// </summary>
    /// <param name="sender"></param>
    /// <param name="e"></param>
    protected void dp_productFamily_SelectedIndexChanged(object sender, EventArgs e)
    {
        try
        {
            lb_error.Text = string.Empty;
            oSessionContext = CRMIntegration.OpenSession(ConfigurationService.GetConfigFileValue("OrderPagesUserName"), ConfigurationService.GetConfigFileValue("OrderPagesPassword"), ConfigurationService.GetConfigFileValue("OrderPagesCompanyName"), Session.SessionID);
            // The value is a group primary key from PopulateProductGroupsControl; only the product
            // list is rebuilt, and the selling-unit and location lists keep their previous
            // contents.
            int _iProductGroupID = Convert.ToInt32(dp_productFamily.SelectedValue);
            PopulateProductControl(_iProductGroupID);
        }
        catch (Exception ex)
        {
            Logger.Error("Error in Page_Load.", ex);
            throw ex;
        }
        finally
        {
            CRMIntegration.ResetSessionContext(oSessionContext, Session.SessionID);
        }
    }

    /// <summary>
    /// dp_product_SelectedIndexChanged
    /// </summary>
    /// <param name="sender"></param>
    /// <param name="e"></param>
    protected void dp_product_SelectedIndexChanged(object sender, EventArgs e)
    {
        try
        {
            lb_error.Text = string.Empty;
            oSessionContext = CRMIntegration.OpenSession(ConfigurationService.GetConfigFileValue("OrderPagesUserName"), ConfigurationService.GetConfigFileValue("OrderPagesPassword"), ConfigurationService.GetConfigFileValue("OrderPagesCompanyName"), Session.SessionID);
            // Choosing a product refills both the selling-unit and location lists for that
            // product.
            int _iProductID = Convert.ToInt32(dp_product.SelectedValue);
            PopulateSeelingUnitControl(_iProductID);
        }
        catch (Exception ex)
        {
            Logger.Error("Error in Page_Load.", ex);
            throw ex;
        }
        finally
        {
            CRMIntegration.ResetSessionContext(oSessionContext, Session.SessionID);
        }
    }

}
