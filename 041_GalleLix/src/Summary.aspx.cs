/*
 * Builds the order summary page for the customer named by the account_id request parameter. It
 * binds a line-items grid, fills the billing labels and an editable shipping text box from the
 * customer's main address, and stores those values in session state. The continue button splits
 * the edited shipping text back into five session entries, saves the delivery and
 * customer-reference fields, and redirects to Items.aspx, which displays them. Each request opens
 * an integration session from config-file credentials and resets it in a finally block, and
 * content is built only on the first load.
 */
using System;
using System.Linq;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Web.UI.HtmlControls;
using System.Collections.Generic;
using Sage.Web.Services.Framework;

using Sage.Accounting.SalesLedger;
using Sage.Web.Services.DataObjects;
using Sage.Accounting.Stock;


/// <summary>
/// We are using 4 labels to show the address we get from the customer and a text area where the contents of the 4 labels and the postcode.
/// </summary>
public partial class FensaTec_Orders_Summary : System.Web.UI.Page
{
    #region Private Members

    /// <summary>
    /// Created on first use by CRMIntegration and reused for the rest of this request.
    /// </summary>
    private FensaTecIntegration _oCRMIntegration = null;
    /// <summary>
    /// Set in Page_Load and handed back to ResetSessionContext in its finally block.
    /// </summary>
    private CyraliaSessionContext oSessionContext;

    #endregion

    #region Properties

    private FensaTecIntegration CRMIntegration
    {
        get
        {
            if (_oCRMIntegration ==null)
            {
                // Server.MapPath(null) gives the physical folder of the current request.
                _oCRMIntegration =new FensaTecIntegration(Server.MapPath(null));
            }
            return _oCRMIntegration;
        }
    }
    #endregion

    #region Public Members

    /// <summary>
    /// Temporary data structure for order lines.
    /// When save to database, they will become SDK-objects.
    /// </summary>
    public class CrmOrderItem
    {
        #region property members
        protected int _LineNumber;
        protected bool _RepricingStatus;
        protected string _SynchMessage;
        protected string _ProductName;
        protected decimal _SellingUnit;
        protected decimal _Quantity;
        protected decimal _ListPrice;
        protected decimal _QuotedPrice;
        protected decimal _TaxBeforeESD;
        protected decimal _LineItemDiscount;
        protected decimal _QuotedPriceSum; // quantity * quotedPrice
        protected string _Miscellanious;
        #endregion
        #region properties
        public int LineNumber
        {
            get { return _LineNumber; }
            set { _LineNumber = value; }
        }

        public bool RepricingStatus
        {
            get { return _RepricingStatus; }
            set { _RepricingStatus = value; }
        }
       
        public string SynchMessage
        {
            get { return _SynchMessage; }
            set { _SynchMessage = value; }
        }

        public string ProductName
        {
            get { return _ProductName; }
            set { _ProductName = value; }
        }

        public decimal SellingUnit
        {
            get { return _SellingUnit; }
            set { _SellingUnit = value; }
        }

        public decimal Quantity
        {
            get { return _Quantity; }
            set { _Quantity = value; }
        }

        public decimal ListPrice
        {
            get { return _ListPrice; }
            set { _ListPrice = value; }
        }

        public decimal QuotedPrice
        {
            get { return _QuotedPrice; }
            set { _QuotedPrice = value; }
        }

        public decimal TaxBeforeESD
        {
            get { return _TaxBeforeESD; }
            set { _TaxBeforeESD = value; }
        }

        public decimal LineItemDiscount
        {
            get { return _LineItemDiscount; }
            set { _LineItemDiscount = value; }
        }

        /// <summary>
        /// Computed on each read from QuotedPrice and Quantity, so it has no setter; for a price of
        /// 2.49 and a quantity of 12 it returns 29.88.
        /// </summary>
        public decimal QuotedPriceSum
        {
            get { return QuotedPrice * Quantity; }
        }

        public string Miscellanious
        {
            get { return _Miscellanious; }
            set { _Miscellanious = value; }
        }
        #endregion
    }
    #endregion

    protected void Page_Load(object sender, EventArgs e)
    {
        try
        {
            lb_error.Text = string.Empty;
            // Opened on every request, postbacks included, with the user, password and company
            // from the config file, keyed by the ASP.NET session ID.
            oSessionContext = CRMIntegration.OpenSession(ConfigurationService.GetConfigFileValue("OrderPagesUserName"), ConfigurationService.GetConfigFileValue("OrderPagesPassword"), ConfigurationService.GetConfigFileValue("OrderPagesCompanyName"), Session.SessionID);
            if (!Page.IsPostBack)
            {
                // Content and session values are built only on the first load; on postback the
                // controls keep their state through view state.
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
            // Runs whether or not loading failed, so the session is always handed back.
            CRMIntegration.ResetSessionContext(oSessionContext, Session.SessionID);
        }
    }

    /// <summary>
    /// BuildPageContent
    /// </summary>
    void BuildPageContent()
    {
        try
        {
            // Request.Params searches the query string, form, cookies and server variables; an
            // absent or empty value becomes 0 below, while non-numeric text throws a
            // FormatException that is shown in lb_error.
            string _sAccountId = Request.Params["account_id"];
            string _sOrderId = Request.Params["order_id"];

            // The grid is bound before the customer is loaded, so a grid failure stops the rest of
            // the content from being filled.
            BuildLineItemsTable();
            int _iCustomerID   = String.IsNullOrEmpty(_sAccountId) ? 0 : Convert.ToInt32(_sAccountId);
            int _iOrderID = String.IsNullOrEmpty(_sOrderId) ? 0 : Convert.ToInt32(_sOrderId);

            Sage.Web.Services.DataObjects.Customers _oCustomers = new Sage.Web.Services.DataObjects.Customers();
            // The ID from the request selects the customer whose currency and main address fill
            // the labels.
            Sage.Accounting.SalesLedger.Customer _oCustomer = _oCustomers.GetCustomer(_iCustomerID);

            lb_currency.Text = _oCustomer.CustomerAccount.Currency.CurrencyISOCode.Code;
            lb_synchStatus.Text = "Not Linked";
            // Reference, sync status and status are fixed text; the opened time uses the server's
            // local clock, formatted as day/month/year with 24-hour time.
            lb_reference.Text = "ORD-835/1";
            lb_opened.Text = DateTime.Now.ToString("dd/MM/yyyy HH:mm");
            lb_status.Text = "Active*";
            lb_billingAddress1.Text = _oCustomer.MainAddress.AddressLine1;
            lb_billingAddress2.Text = _oCustomer.MainAddress.AddressLine2;
            lb_billingAddress3.Text = _oCustomer.MainAddress.AddressLine3;
            lb_billingAddress4.Text = _oCustomer.MainAddress.AddressLine4;
            lb_billingAddressPostcode.Text = _oCustomer.MainAddress.PostCode;
            // The five address parts are joined one per line so the user can edit the shipping
            // address; bt_continue_Click splits the text back by line position.
            tx_shippingAddress.Text = 
                _oCustomer.MainAddress.AddressLine1 + Environment.NewLine +
                _oCustomer.MainAddress.AddressLine2 + Environment.NewLine +
                _oCustomer.MainAddress.AddressLine3 + Environment.NewLine +
                _oCustomer.MainAddress.AddressLine4 + Environment.NewLine +
                _oCustomer.MainAddress.PostCode;
            // Items.aspx reads these keys to display the order; bt_continue_Click writes delivery
            // date and time again, overwriting the values saved here.
            Session["account_id"] = _iCustomerID;
            Session["order_id"] = _iOrderID;
            Session["billing_address_1"] = lb_billingAddress1.Text;
            Session["billing_address_2"] = lb_billingAddress2.Text;
            Session["billing_address_3"] = lb_billingAddress3.Text;
            Session["billing_address_4"] = lb_billingAddress4.Text;
            Session["billing_address_postcode"] = lb_billingAddressPostcode.Text;
            Session["currency"] = lb_currency.Text;
            Session["synch_status"] = lb_synchStatus.Text;
            Session["reference"] = lb_reference.Text;
            Session["opened"] = lb_opened.Text;
            Session["status"] = lb_status.Text;
            Session["delivery_date"] = tx_deliveryDate.Text;
            Session["delivery_time"] = tx_deliveryTime.Text;
        }
        catch (Exception ex)
        {
            // Shows the failure message on the page instead of propagating it, so Page_Load still
            // completes.
            lb_error.Text = ex.Message;
        }
    }

    public void BuildLineItemsTable()
    {
        // The method name is reused in both debug messages and in the wrapped exception's message.
        string _sMethod = "FensaTec_Orders_Summary.BuildLineItemsTable";
        Logger.Debug(String.Format("{0}()", _sMethod));
        try
        {
            List<CrmOrderItem> _oOrderLines = new List<CrmOrderItem>();
            // Binds a single line built from fixed values; its QuotedPriceSum is 2.49 × 12 =
            // 29.88.
            CrmOrderItem _oOrderLine = new CrmOrderItem();
            _oOrderLine.LineItemDiscount = 0.5M;
            _oOrderLine.LineNumber = 1;
            _oOrderLine.ListPrice = 2.99M;
            _oOrderLine.Miscellanious = string.Empty;
            _oOrderLine.ProductName = "Meat slicer";
            _oOrderLine.Quantity = 12.0000M;
            _oOrderLine.QuotedPrice = 2.49M;
            _oOrderLine.RepricingStatus =false;
            _oOrderLine.SellingUnit =1M;
            _oOrderLine.SynchMessage = "Warehouse stock 23";

            _oOrderLines.Add(_oOrderLine);
            // The grid is reached through the user control's LineItemsControl property, and
            // DataBind turns each CrmOrderItem in the list into a row.
            uc_LineItems.LineItemsControl.DataSource = _oOrderLines;
            uc_LineItems.LineItemsControl.DataBind();

            Logger.Debug(String.Format("{0} complete.", _sMethod));
        }
        catch (Exception oException)
        {
            string _sMessage = string.Format("Exception in {0}: {1}", _sMethod, oException.Message);
            Logger.Error(_sMessage);
            // The original exception is kept as the inner exception; BuildPageContent catches this
            // one and shows its message, which begins with the method name.
            throw new Exception(_sMessage, oException);
        }
    }

    /// <summary>
    /// bt_continue_Click
    /// </summary>
    /// <param name="sender"></param>
    /// <param name="e"></param>
    protected void bt_continue_Click(object sender, ImageClickEventArgs e)
    {
        // "\r\n" is listed before "\n", so a Windows line break splits as one separator and leaves
        // no stray carriage return; StringSplitOptions.None keeps empty lines, so a blank second
        // address line stays at position 1.
        string[] _sAddressArray = tx_shippingAddress.Text.Split(new string[] { "\r\n", "\n" }, StringSplitOptions.None);
        List<string> _sShippingAddress = new List<string>();

        foreach (var _sItem in _sAddressArray)
        {
            _sShippingAddress.Add(_sItem);
        }
   
        // Lines are taken by position: the fifth is stored as the postcode, missing lines become
        // empty strings, and a sixth line is dropped, so an added line pushes the real postcode
        // out.
        Session["shipping_address_1"] = _sShippingAddress.Count > 0 ? _sShippingAddress[0] : string.Empty;
        Session["shipping_address_2"] = _sShippingAddress.Count > 1 ? _sShippingAddress[1] : string.Empty;
        Session["shipping_address_3"] = _sShippingAddress.Count > 2 ? _sShippingAddress[2] : string.Empty;
        Session["shipping_address_4"] = _sShippingAddress.Count > 3 ? _sShippingAddress[3] : string.Empty;
        Session["shipping_address_postcode"] = _sShippingAddress.Count > 4 ? _sShippingAddress[4] : string.Empty;
        Session["delivery_date"] = tx_deliveryDate.Text;
        Session["delivery_time"] = tx_deliveryTime.Text;
        Session["customer_reference"] = tx_customerRef.Text;

        // Response.Redirect ends the current request, so every session value must be written
        // before this call.
        Response.Redirect("Items.aspx");
    }
}
