<%@ Page Language="C#" MasterPageFile="CyraliaCRM.master" Inherits="FensaTec_Orders_Items" %>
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
<p>shippingAddress1: <asp:Label ID="lb_shippingAddress1" runat="server" /></p>
<p>shippingAddress2: <asp:Label ID="lb_shippingAddress2" runat="server" /></p>
<p>shippingAddress3: <asp:Label ID="lb_shippingAddress3" runat="server" /></p>
<p>shippingAddress4: <asp:Label ID="lb_shippingAddress4" runat="server" /></p>
<p>shippingAddressPostcode: <asp:Label ID="lb_shippingAddressPostcode" runat="server" /></p>
<p>deliveryDate: <asp:Label ID="lb_deliveryDate" runat="server" /></p>
<p>customerRef: <asp:Label ID="lb_customerRef" runat="server" /></p>
</asp:Content>
