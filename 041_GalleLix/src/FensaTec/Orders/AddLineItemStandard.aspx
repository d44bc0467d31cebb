<%@ Page Language="C#" MasterPageFile="CyraliaCRM.master" Inherits="FensaTec_Orders_AddLineItemStandard" %>
<asp:Content ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
<asp:DropDownList ID="dp_productFamily" runat="server" AutoPostBack="true" OnSelectedIndexChanged="dp_productFamily_SelectedIndexChanged" />
<asp:DropDownList ID="dp_product" runat="server" AutoPostBack="true" OnSelectedIndexChanged="dp_product_SelectedIndexChanged" />
<asp:DropDownList ID="dp_sellingUnit" runat="server" />
<asp:DropDownList ID="dp_location" runat="server" />
<p>error: <asp:Label ID="lb_error" runat="server" /></p>
<asp:ImageButton ID="bt_continue" runat="server" AlternateText="Continue" OnClick="bt_continue_Click" />
</asp:Content>
