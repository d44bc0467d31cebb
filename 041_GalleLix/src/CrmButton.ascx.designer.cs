public partial class FensaTec_UserControls_CrmButton
{
    protected System.Web.UI.HtmlControls.HtmlAnchor lk_label;

    protected System.Web.UI.WebControls.ImageButton bt_button;
}
