public partial class FensaTec_Orders_AddLineItemStandard
{
    protected System.Web.UI.WebControls.DropDownList dp_productFamily;

    protected System.Web.UI.WebControls.DropDownList dp_product;

    protected System.Web.UI.WebControls.DropDownList dp_sellingUnit;

    protected System.Web.UI.WebControls.DropDownList dp_location;

    protected System.Web.UI.WebControls.Label lb_error;
}
