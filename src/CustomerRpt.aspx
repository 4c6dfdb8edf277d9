<%@ Page Inherits="TfsDemo.CustomerRpt" AutoEventWireup="false" %>
<html>
<head><title id="title" runat="server"></title></head>
<body>
  <asp:DataGrid id="dgResultsData" runat="server" AutoGenerateColumns="False" CellPadding="3">
    <Columns>
      <asp:BoundColumn DataField="CustomerId" HeaderText="Id No." />
      <asp:BoundColumn DataField="CustomerName" HeaderText="Customer Name" />
      <asp:BoundColumn DataField="LookupDescrip" HeaderText="Lookup Value" />
      <asp:BoundColumn DataField="CategoryDescrip" HeaderText="Category" />
      <asp:BoundColumn DataField="PostCode" HeaderText="Post Code" />
      <asp:BoundColumn DataField="PhoneNo" HeaderText="Phone No" />
      <asp:BoundColumn DataField="NoOfEmployees" HeaderText="No. of Employees" />
      <asp:BoundColumn DataField="AccountBalance" HeaderText="Account Balance" DataFormatString="{0:N2}" />
      <asp:BoundColumn DataField="MailFlag" HeaderText="Mail" />
    </Columns>
  </asp:DataGrid>
</body>
</html>
