<%@ Page Language="C#" MasterPageFile="CyraliaCRM.master" Inherits="FensaTec_Orders_Summary" %>
<%@ Register TagPrefix="crm" TagName="LineItemsTable" Src="../UserControls/LineItemsTable.ascx" %>
<asp:Content ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
<p>billingAddress1: <asp:Label ID="lb_billingAddress1" runat="server" /></p>
<p>billingAddress2: <asp:Label ID="lb_billingAddress2" runat="server" /></p>
<p>billingAddress3: <asp:Label ID="lb_billingAddress3" runat="server" /></p>
<p>billingAddress4: <asp:Label ID="lb_billingAddress4" runat="server" /></p>
<p>billingAddressPostcode: <asp:Label ID="lb_billingAddressPostcode" runat="server" /></p>
<p>currency: <asp:Label ID="lb_currency" runat="server" /></p>
<p>synchStatus: <asp:Label ID="lb_synchStatus" runat="server" /></p>
<p>reference: <asp:Label ID="lb_reference" runat="server" /></p>
<p>opened: <asp:Label ID="lb_opened" runat="server" /></p>
<p>status: <asp:Label ID="lb_status" runat="server" /></p>
<p>error: <asp:Label ID="lb_error" runat="server" /></p>
<p>deliveryDate: <asp:TextBox ID="tx_deliveryDate" runat="server" /></p>
<p>deliveryTime: <asp:TextBox ID="tx_deliveryTime" runat="server" /></p>
<p>customerRef: <asp:TextBox ID="tx_customerRef" runat="server" /></p>
<p>shippingAddress: <asp:TextBox ID="tx_shippingAddress" runat="server" TextMode="MultiLine" /></p>
<crm:LineItemsTable ID="uc_LineItems" runat="server" />
<asp:ImageButton ID="bt_continue" runat="server" AlternateText="Continue" OnClick="bt_continue_Click" />
</asp:Content>
