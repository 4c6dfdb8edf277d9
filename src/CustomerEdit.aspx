<%@ Page Inherits="TfsDemo.CustomerEdit" AutoEventWireup="false" %>
<%@ Register TagPrefix="uc" TagName="Menu" Src="ucMenu.ascx" %>
<%@ Register TagPrefix="uc" TagName="BottomNav" Src="ucBottomNav.ascx" %>
<html>
<head>
<title id="title" runat="server"></title>
<script type="text/javascript">
  function getconfirm() { return confirm('Delete this contact?'); }
</script>
</head>
<body>
<form id="Form1" runat="server">
  <uc:Menu id="MyMenu" runat="server" MenuOption="2" />
  <p><asp:HyperLink id="hlBranchInfo0" runat="server" /><asp:Literal id="litBranchInfo1" runat="server" /><asp:HyperLink id="hlBranchInfo1" runat="server" /><asp:Literal id="litBranchInfo2" runat="server" /><asp:HyperLink id="hlBranchInfo2" runat="server" /></p>
  <h2><asp:Literal id="litPageName" runat="server" /></h2>
  <p style="color:red"><asp:Literal id="litErrMessage" runat="server" /></p>
  <p>
    Category: <asp:DropDownList id="ddlCategoryFilter" runat="server" AutoPostBack="True" OnSelectedIndexChanged="SelectionCriteriaChanged" DataTextField="CategoryDescrip" DataValueField="CategoryId" />
    Customer: <asp:DropDownList id="ddlRecordSelector" runat="server" AutoPostBack="True" DataTextField="CustomerName" DataValueField="CustomerId" />
  </p>
  <table>
    <tr><td>Customer Id</td><td><asp:Literal id="CustomerId" runat="server" /><span style="color:red"><asp:Literal id="litTransFlag1" runat="server" /><asp:Literal id="litTransFlag2" runat="server" /></span></td></tr>
    <tr><td>Customer Name</td><td><asp:TextBox id="CustomerName" runat="server" MaxLength="100" /></td></tr>
    <tr><td>Lookup</td><td><asp:DropDownList id="ddlLookupSelect" runat="server" DataTextField="LookupDescrip" DataValueField="LookupId" /></td></tr>
    <tr><td>Category</td><td><asp:DropDownList id="ddlCategorySelect" runat="server" DataTextField="CategoryDescrip" DataValueField="CategoryId" /></td></tr>
    <tr><td>Post Code</td><td><asp:TextBox id="PostCode" runat="server" MaxLength="15" /></td></tr>
    <tr><td>Phone No</td><td><asp:TextBox id="PhoneNo" runat="server" MaxLength="15" /></td></tr>
    <tr><td>No Of Employees</td><td><asp:TextBox id="NoOfEmployees" runat="server" /></td></tr>
    <tr><td>Account Balance</td><td><asp:TextBox id="AccountBalance" runat="server" /></td></tr>
    <tr><td>Mail Flag</td><td><asp:CheckBox id="MailFlag" runat="server" /></td></tr>
  </table>
  <p>
    <asp:Button id="butPageItem1" runat="server" Text="Save" CommandArgument="101" OnClick="OnButtonClick" />
    <asp:Button id="butPageItem2" runat="server" Text="Cancel" CommandArgument="102" OnClick="OnButtonClick" />
    <asp:Button id="butPageItem3" runat="server" Text="Back" CommandArgument="103" OnClick="OnButtonClick" />
    <asp:Button id="butPageItem4" runat="server" Text="Add New" CommandArgument="104" OnClick="OnButtonClick" />
  </p>
  <h3>Contacts</h3>
  <asp:DataGrid id="dgMyGrid" runat="server" DataKeyField="ContactId" AutoGenerateColumns="False" AllowSorting="True" ShowFooter="True" CellPadding="3">
    <HeaderStyle BackColor="#AAAADD" />
    <ItemStyle BackColor="#EEEEEE" ForeColor="Navy" />
    <AlternatingItemStyle BackColor="Gainsboro" ForeColor="Navy" />
    <Columns>
      <asp:TemplateColumn>
        <ItemTemplate>
          <asp:ImageButton id="butEdit" runat="server" ImageUrl="images/bEdit.gif" AlternateText="Edit" CommandName="Edit" />
          <asp:ImageButton id="butDelete" runat="server" ImageUrl="images/bDelete.gif" AlternateText="Delete" CommandName="Delete" />
        </ItemTemplate>
        <EditItemTemplate>
          <asp:ImageButton id="butUpdate" runat="server" ImageUrl="images/bUpdate.gif" AlternateText="Update" CommandName="Update" />
          <asp:ImageButton id="butCancel" runat="server" ImageUrl="images/bCancel.gif" AlternateText="Cancel" CommandName="Cancel" />
        </EditItemTemplate>
        <FooterTemplate>
          <asp:ImageButton id="butAdd" runat="server" ImageUrl="images/bAdd.gif" AlternateText="Add" CommandName="AddEdit" />
          <asp:ImageButton id="butAddSave" runat="server" ImageUrl="images/bSave.gif" AlternateText="Save" CommandName="AddSave" Visible="False" />
          <asp:ImageButton id="butAddCancel" runat="server" ImageUrl="images/bCancel.gif" AlternateText="Cancel" CommandName="AddCancel" Visible="False" />
        </FooterTemplate>
      </asp:TemplateColumn>
      <asp:TemplateColumn HeaderText="Contact Name" SortExpression="ContactName">
        <ItemTemplate><%# Eval("ContactName") %></ItemTemplate>
        <EditItemTemplate><asp:TextBox id="edit_ContactName" runat="server" MaxLength="100" Text='<%# Eval("ContactName") %>' /></EditItemTemplate>
        <FooterTemplate><asp:TextBox id="add_ContactName" runat="server" MaxLength="100" Visible="False" /></FooterTemplate>
      </asp:TemplateColumn>
      <asp:TemplateColumn HeaderText="Lookup" SortExpression="LookupDescrip">
        <ItemTemplate><%# Eval("LookupDescrip") %></ItemTemplate>
        <EditItemTemplate><asp:DropDownList id="edit_Lookup" runat="server" DataSource='<%# gDs %>' DataMember="LookupDataTable" DataTextField="LookupDescrip" DataValueField="LookupId" SelectedIndex='<%# GetLookupDataIndex(Eval("LookupDescrip").ToString()) %>' /></EditItemTemplate>
        <FooterTemplate><asp:DropDownList id="add_Lookup" runat="server" DataTextField="LookupDescrip" DataValueField="LookupId" Visible="False" /></FooterTemplate>
      </asp:TemplateColumn>
      <asp:TemplateColumn HeaderText="Phone No" SortExpression="PhoneNo">
        <ItemTemplate><%# Eval("PhoneNo") %></ItemTemplate>
        <EditItemTemplate><asp:TextBox id="edit_PhoneNo" runat="server" MaxLength="50" Text='<%# Eval("PhoneNo") %>' /></EditItemTemplate>
        <FooterTemplate><asp:TextBox id="add_PhoneNo" runat="server" MaxLength="50" Visible="False" /></FooterTemplate>
      </asp:TemplateColumn>
    </Columns>
  </asp:DataGrid>
  <asp:Literal id="litUpdateFlag" runat="server" Text="N" Visible="False" />
  <asp:TextBox id="txbSavedFlag" runat="server" Visible="False" />
  <asp:Literal id="litSortField" runat="server" Visible="False" />
  <uc:BottomNav id="MyBottomNav" runat="server" ShowHelpFlag="1" />
</form>
</body>
</html>
