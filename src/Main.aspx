<%@ Page Inherits="TfsDemo.Main" AutoEventWireup="false" %>
<%@ Register TagPrefix="uc" TagName="Menu" Src="ucMenu.ascx" %>
<%@ Register TagPrefix="uc" TagName="BottomNav" Src="ucBottomNav.ascx" %>
<html>
<head><title id="title" runat="server"></title></head>
<body>
<form id="Form1" runat="server">
  <uc:Menu id="MyMenu" runat="server" MenuOption="2" />
  <p><asp:HyperLink id="hlBranchInfo0" runat="server" /></p>
  <h2><asp:Literal id="litPageName" runat="server" /></h2>
  <p style="color:red"><asp:Literal id="litErrMessage" runat="server" /></p>
  <asp:Table id="tblMain" runat="server">
    <asp:TableRow id="trMenuRow1" runat="server"><asp:TableCell><asp:Button id="butMenu1" runat="server" Text="Customer" CommandArgument="101" OnClick="OnButtonClick" /></asp:TableCell></asp:TableRow>
    <asp:TableRow id="trMenuRow2" runat="server"><asp:TableCell><asp:Button id="butMenu2" runat="server" Text="Category" CommandArgument="102" OnClick="OnButtonClick" /></asp:TableCell></asp:TableRow>
    <asp:TableRow id="trMenuRow3" runat="server"><asp:TableCell><asp:Button id="butMenu3" runat="server" Text="Lookup" CommandArgument="103" OnClick="OnButtonClick" /></asp:TableCell></asp:TableRow>
    <asp:TableRow id="trMenuRow4" runat="server"><asp:TableCell><asp:Button id="butMenu4" runat="server" Text="Log Out" CommandArgument="104" OnClick="OnButtonClick" /></asp:TableCell></asp:TableRow>
    <asp:TableRow id="trMenuRow5" runat="server"><asp:TableCell><asp:Button id="butMenu5" runat="server" Text="Administration" CommandArgument="105" OnClick="OnButtonClick" /></asp:TableCell></asp:TableRow>
  </asp:Table>
  <uc:BottomNav id="MyBottomNav" runat="server" ShowHelpFlag="1" />
</form>
</body>
</html>
