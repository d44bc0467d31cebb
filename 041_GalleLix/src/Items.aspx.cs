/*
 * Shows a read-only summary of an order by copying values from session state into labels on the
 * first load. The summary page's BuildPageContent writes the billing, currency, status and
 * reference keys, and its continue button writes the shipping, delivery and customer-reference
 * keys.
 */
using System;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Web.UI.HtmlControls;

public partial class FensaTec_Orders_Items : System.Web.UI.Page
{
    protected void Page_Load(object sender, EventArgs e)
    {
        if (!Page.IsPostBack)
        {
            // Convert.ToString turns a missing session key into an empty string, so an absent
            // value shows as a blank label.
            lb_billingAddress1.Text = Convert.ToString(Session["billing_address_1"]);
            lb_billingAddress2.Text = Convert.ToString(Session["billing_address_2"]); 
            lb_billingAddress3.Text = Convert.ToString(Session["billing_address_3"]); 
            lb_billingAddress4.Text = Convert.ToString(Session["billing_address_4"]); 
            lb_billingAddressPostcode.Text = Convert.ToString(Session["billing_address_postcode"]); 
            lb_shippingAddress1.Text = Convert.ToString(Session["shipping_address_1"]);
            lb_shippingAddress2.Text = Convert.ToString(Session["shipping_address_2"]);
            lb_shippingAddress3.Text = Convert.ToString(Session["shipping_address_3"]);
            lb_shippingAddress4.Text = Convert.ToString(Session["shipping_address_4"]);
            lb_shippingAddressPostcode.Text = Convert.ToString(Session["shipping_address_postcode"]);
            lb_currency.Text = Convert.ToString(Session["currency"]);
            lb_customerRef.Text = Convert.ToString(Session["customer_reference"]);
            // Date and time are joined with a space, so when neither is set the label holds a
            // single space.
            lb_deliveryDate.Text = Convert.ToString(Session["delivery_date"]) + " " + Convert.ToString(Session["delivery_time"]);
            lb_opened.Text = Convert.ToString(Session["opened"]);
            lb_reference.Text = Convert.ToString(Session["reference"]);
            lb_status.Text = Convert.ToString(Session["status"]);
            lb_synchStatus.Text = Convert.ToString(Session["synch_status"]);
        }
    }
}
