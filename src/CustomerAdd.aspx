<%@ Page Inherits="TfsDemo.CustomerAdd" AutoEventWireup="false" %>
<%@ Register TagPrefix="uc" TagName="Menu" Src="ucMenu.ascx" %>
<%@ Register TagPrefix="uc" TagName="BottomNav" Src="ucBottomNav.ascx" %>
<html>
<head><title id="title" runat="server"></title></head>
<body>
<form id="Form1" runat="server">
  <uc:Menu id="MyMenu" runat="server" MenuOption="2" />
  <p><asp:HyperLink id="hlBranchInfo0" runat="server" /><asp:Literal id="litBranchInfo1" runat="server" /><asp:HyperLink id="hlBranchInfo1" runat="server" /><asp:Literal id="litBranchInfo2" runat="server" /><asp:HyperLink id="hlBranchInfo2" runat="server" /></p>
  <h2><asp:Literal id="litPageName" runat="server" /></h2>
  <p style="color:red"><asp:Literal id="litErrMessage" runat="server" /></p>
  <table>
    <tr><td>Customer Id</td><td><asp:Literal id="CustomerId" runat="server" /></td></tr>
    <tr><td>Customer Name</td><td><asp:TextBox id="CustomerName" runat="server" MaxLength="100" /></td></tr>
    <tr><td>Lookup</td><td><asp:DropDownList id="ddlLookupSelect" runat="server" DataTextField="LookupDescrip" DataValueField="LookupId" /></td></tr>
    <tr><td>Category</td><td><asp:DropDownList id="ddlCategorySelect" runat="server" DataTextField="CategoryDescrip" DataValueField="CategoryId" /></td></tr>
    <tr><td>Post Code</td><td><asp:TextBox id="PostCode" runat="server" MaxLength="15" /></td></tr>
    <tr><td>Phone No</td><td><asp:TextBox id="PhoneNo" runat="server" MaxLength="15" /></td></tr>
    <tr><td>No Of Employees</td><td><asp:TextBox id="NoOfEmployees" runat="server" Text="0" /></td></tr>
    <tr><td>Mail Flag</td><td><asp:CheckBox id="MailFlag" runat="server" /></td></tr>
  </table>
  <p>
    <asp:Button id="butPageItem1" runat="server" Text="Save" CommandArgument="101" OnClick="OnButtonClick" />
    <asp:Button id="butPageItem2" runat="server" Text="Clear" CommandArgument="102" OnClick="OnButtonClick" />
    <asp:Button id="butPageItem3" runat="server" Text="Return" CommandArgument="103" OnClick="OnButtonClick" />
  </p>
  <asp:Literal id="litUpdateFlag" runat="server" Text="N" Visible="False" />
  <asp:TextBox id="txbSavedFlag" runat="server" Visible="False" />
  <uc:BottomNav id="MyBottomNav" runat="server" ShowHelpFlag="1" />
</form>
</body>
</html>
