public partial class FensaTec_Orders_CyraliaCRM
{
    protected System.Web.UI.WebControls.ContentPlaceHolder ContentPlaceHolder1;

    protected System.Web.UI.HtmlControls.HtmlForm form1;
}
