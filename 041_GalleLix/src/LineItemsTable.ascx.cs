/*
 * Wraps a grid view and exposes it through LineItemsControl so the hosting page can set its data
 * source and bind it.
 */
using System;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Web.UI.HtmlControls;

public partial class FensaTec_UserControls_LineItemsTable : System.Web.UI.UserControl
{
    #region Properties

    public GridView LineItemsControl
    {
        get
        {
            return gv_lineitems;
        }
    }

    #endregion



    protected void Page_Load(object sender, EventArgs e)
    {
    }

}
