<%@ Control Language="C#" Inherits="FensaTec_UserControls_LineItemsTable" %>
<asp:GridView ID="gv_lineitems" runat="server" />
