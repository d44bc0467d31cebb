public partial class FensaTec_UserControls_LineItemsTable
{
    protected System.Web.UI.WebControls.GridView gv_lineitems;
}
