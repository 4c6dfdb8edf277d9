<%@ Page Inherits="TfsDemo.Customer" AutoEventWireup="false" %>
<%@ Register TagPrefix="uc" TagName="Menu" Src="ucMenu.ascx" %>
<%@ Register TagPrefix="uc" TagName="BottomNav" Src="ucBottomNav.ascx" %>
<%@ Register TagPrefix="hg" Namespace="DBauer.Web.UI.WebControls" Assembly="DBauer.Web.UI.WebControls.HierarGrid" %>
<html>
<head><title id="title" runat="server"></title>
<script type="text/javascript">
  function getconfirm() { return confirm('Are you sure you want to delete this customer and its contacts?'); }
</script>
</head>
<body>
<form id="Form1" runat="server">
  <uc:Menu id="MyMenu" runat="server" MenuOption="2" />
  <p><asp:HyperLink id="hlBranchInfo0" runat="server" /><asp:Literal id="litBranchInfo1" runat="server" /><asp:HyperLink id="hlBranchInfo1" runat="server" /></p>
  <h2><asp:Literal id="litPageName" runat="server" /></h2>
  <p style="color:red"><asp:Literal id="litErrMessage" runat="server" /></p>
  <p>
    <asp:ImageButton id="FirstButton" runat="server" CommandArgument="first" OnClick="PagerButtonClick" ImageUrl="images/bFirst.gif" AlternateText="First" AccessKey="T" />
    <asp:ImageButton id="PrevButton" runat="server" CommandArgument="prev" OnClick="PagerButtonClick" ImageUrl="images/bPrev.gif" AlternateText="Previous" AccessKey="V" />
    <asp:ImageButton id="NextButton" runat="server" CommandArgument="next" OnClick="PagerButtonClick" ImageUrl="images/bNext.gif" AlternateText="Next" AccessKey="X" />
    <asp:ImageButton id="LastButton" runat="server" CommandArgument="last" OnClick="PagerButtonClick" ImageUrl="images/bLast.gif" AlternateText="Last" AccessKey="L" />
    <asp:ImageButton id="EditButton" runat="server" CommandArgument="edit" OnClick="PagerButtonClick" ImageUrl="images/bEdit.gif" AlternateText="Edit" ToolTip="Edit customers" />
    <asp:ImageButton id="NewButton" runat="server" CommandArgument="new" OnClick="PagerButtonClick" ImageUrl="images/bNew.gif" AlternateText="New" ToolTip="Add a new customer" />
    <asp:ImageButton id="ExcelButton" runat="server" CommandArgument="excel" OnClick="PagerButtonClick" ImageUrl="images/bExcel.gif" AlternateText="Excel" ToolTip="Export to Excel" />
    Page size:
    <asp:DropDownList id="ddlPageSize" runat="server" AutoPostBack="True" OnSelectedIndexChanged="RePage">
      <asp:ListItem Value="5">5</asp:ListItem>
      <asp:ListItem Value="10">10</asp:ListItem>
      <asp:ListItem Value="20">20</asp:ListItem>
      <asp:ListItem Value="50">50</asp:ListItem>
    </asp:DropDownList>
    Category:
    <asp:DropDownList id="ddlCategoryFilter" runat="server" AutoPostBack="True" OnSelectedIndexChanged="SelectionCriteriaChanged" DataTextField="CategoryDescrip" DataValueField="CategoryId" />
    <asp:CheckBox id="ckbLocation" runat="server" Text="Location" AutoPostBack="True" OnCheckedChanged="RePage" />
    <asp:CheckBox id="ckbFinancial" runat="server" Text="Financial" AutoPostBack="True" OnCheckedChanged="RePage" />
  </p>
  <p><asp:Literal id="litRecordData" runat="server" /> <asp:Literal id="litPageData" runat="server" /></p>
  <hg:HierarGrid id="hgMyGrid" runat="server" DataKeyField="CustomerId" AutoGenerateColumns="False" AllowPaging="True" AllowSorting="True" PagerStyle-Visible="False"
      CellPadding="3" ItemStyle-ForeColor="Navy" ItemStyle-BackColor="#EEEEEE" AlternatingItemStyle-BackColor="Gainsboro" HeaderStyle-Font-Bold="True">
    <Columns>
      <asp:TemplateColumn>
        <ItemTemplate>
          <asp:ImageButton id="butEdit" runat="server" CommandName="Edit" ImageUrl="images/bEdit.gif" AlternateText="Edit" />
          <asp:ImageButton id="butDelete" runat="server" CommandName="Delete" ImageUrl="images/bDelete.gif" AlternateText="Delete" />
        </ItemTemplate>
      </asp:TemplateColumn>
      <asp:BoundColumn DataField="CustomerId" HeaderText="Id No." SortExpression="CustomerId" />
      <asp:BoundColumn DataField="CustomerName" HeaderText="Customer Name" SortExpression="CustomerName" />
      <asp:BoundColumn DataField="LookupDescrip" HeaderText="Lookup Value" SortExpression="LookupDescrip" />
      <asp:BoundColumn DataField="CategoryDescrip" HeaderText="Category" SortExpression="CategoryDescrip" />
      <asp:BoundColumn DataField="MailFlag" HeaderText="Mail" />
      <asp:BoundColumn DataField="PostCode" HeaderText="Post Code" />
      <asp:BoundColumn DataField="PhoneNo" HeaderText="Phone No" />
      <asp:BoundColumn DataField="NoOfEmployees" HeaderText="No. of Employees" SortExpression="NoOfEmployees" />
      <asp:BoundColumn DataField="AccountBalance" HeaderText="Account Balance" SortExpression="AccountBalance" DataFormatString="{0:N2}" />
      <asp:BoundColumn DataField="LookupId" Visible="False" />
      <asp:BoundColumn DataField="TrxFlag1" Visible="False" />
      <asp:BoundColumn DataField="TrxFlag2" Visible="False" />
      <asp:BoundColumn DataField="CategoryId" Visible="False" />
    </Columns>
  </hg:HierarGrid>
  <asp:Literal id="litSortField" runat="server" Visible="False" />
  <p><asp:Button id="butPageItem1" runat="server" Text="Main Menu" OnClick="OnButtonClick" /></p>
  <uc:BottomNav id="MyBottomNav" runat="server" ShowHelpFlag="1" />
</form>
</body>
</html>
