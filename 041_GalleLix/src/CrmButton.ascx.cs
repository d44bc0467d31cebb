using System;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Web.UI.HtmlControls;

/// <summary>
/// This control renders a branded button made of an image button and a text link; both raise the same click handler.
/// </summary>
public partial class FensaTec_UserControls_CrmButton : System.Web.UI.UserControl
{
    #region Public Members

    public EventHandler ButtonEventHandler;
    #endregion

    protected void Page_Load(object sender, EventArgs e)
    {
        lk_label.ServerClick += ButtonEventHandler;
        bt_button.Click += new ImageClickEventHandler(ButtonEventHandler.Invoke);
    }
}
