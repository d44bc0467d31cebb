<%@ Control Language="C#" Inherits="FensaTec_UserControls_CrmButton" %>
<a id="lk_label" runat="server">Continue</a>
<asp:ImageButton ID="bt_button" runat="server" AlternateText="Continue" />
