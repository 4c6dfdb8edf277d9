<%@ Control Inherits="TfsDemo.Contact" AutoEventWireup="false" %>
<asp:DataGrid id="dgMyGrid" runat="server" AutoGenerateColumns="False" CellPadding="2" ForeColor="Navy"
    ItemStyle-BackColor="#EEEEEE" AlternatingItemStyle-BackColor="Gainsboro" HeaderStyle-Font-Bold="True">
  <Columns>
    <asp:BoundColumn DataField="ContactName" HeaderText="Contact Name" />
    <asp:BoundColumn DataField="LookupDescrip" HeaderText="Lookup" />
    <asp:BoundColumn DataField="PhoneNo" HeaderText="Phone No" />
  </Columns>
</asp:DataGrid>
