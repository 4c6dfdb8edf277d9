<%@ Page Inherits="TfsDemo.About" AutoEventWireup="false" %>
<%@ Register TagPrefix="uc" TagName="Menu" Src="ucMenu.ascx" %>
<%@ Register TagPrefix="uc" TagName="BottomNav" Src="ucBottomNav.ascx" %>
<html>
<head><title id="title" runat="server"></title></head>
<body>
<form id="Form1" runat="server">
  <uc:Menu id="MyMenu" runat="server" MenuOption="1" />
  <p><asp:HyperLink id="hlBranchInfo0" runat="server" /></p>
  <h2><asp:Literal id="litPageName" runat="server" /></h2>
  <p style="color:red"><asp:Literal id="litErrMessage" runat="server" /></p>
  <p>TfsDemo: customers, their contacts, categories and lookup values.</p>
  <asp:Button id="butPageItem1" runat="server" Text="Main Menu" OnClick="OnButtonClick" />
  <uc:BottomNav id="MyBottomNav" runat="server" ShowHelpFlag="0" />
</form>
</body>
</html>
