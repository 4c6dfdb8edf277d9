<%@ Page Inherits="TfsDemo.Category" AutoEventWireup="false" %>
<%@ Register TagPrefix="uc" TagName="Menu" Src="ucMenu.ascx" %>
<%@ Register TagPrefix="uc" TagName="BottomNav" Src="ucBottomNav.ascx" %>
<html>
<head><title id="title" runat="server"></title>
<script type="text/javascript">
  function getconfirm() { return confirm('Are you sure you want to delete this record?'); }
</script>
</head>
<body>
<form id="Form1" runat="server">
  <uc:Menu id="MyMenu" runat="server" MenuOption="2" />
  <p><asp:HyperLink id="hlBranchInfo0" runat="server" /><asp:Literal id="litBranchInfo1" runat="server" /><asp:HyperLink id="hlBranchInfo1" runat="server" /></p>
  <h2><asp:Literal id="litPageName" runat="server" /></h2>
  <p style="color:red"><asp:Literal id="litErrMessage" runat="server" /></p>
  <asp:DataGrid id="dgMyGrid" runat="server" DataKeyField="CategoryId" AutoGenerateColumns="False" AllowSorting="True" ShowFooter="True"
      CellPadding="3" ItemStyle-BackColor="#EEEEEE" ItemStyle-ForeColor="Navy" AlternatingItemStyle-BackColor="Gainsboro" AlternatingItemStyle-ForeColor="Navy" HeaderStyle-Font-Bold="True">
    <Columns>
      <asp:TemplateColumn>
        <ItemTemplate>
          <asp:ImageButton id="butEdit" runat="server" CommandName="Edit" ImageUrl="images/bEdit.gif" AlternateText="Edit" />
          <asp:ImageButton id="butDelete" runat="server" CommandName="Delete" ImageUrl="images/bDelete.gif" AlternateText="Delete" />
        </ItemTemplate>
        <EditItemTemplate>
          <asp:ImageButton id="butUpdate" runat="server" CommandName="Update" ImageUrl="images/bUpdate.gif" AlternateText="Update" />
          <asp:ImageButton id="butCancel" runat="server" CommandName="Cancel" ImageUrl="images/bCancel.gif" AlternateText="Cancel" />
        </EditItemTemplate>
        <FooterTemplate>
          <asp:ImageButton id="butAdd" runat="server" CommandName="AddEdit" ImageUrl="images/bAdd.gif" AlternateText="Add" />
          <asp:ImageButton id="butAddSave" runat="server" CommandName="AddSave" ImageUrl="images/bSave.gif" AlternateText="Save" Visible="False" />
          <asp:ImageButton id="butAddCancel" runat="server" CommandName="AddCancel" ImageUrl="images/bCancel.gif" AlternateText="Cancel" Visible="False" />
        </FooterTemplate>
      </asp:TemplateColumn>
      <asp:BoundColumn DataField="CategoryId" HeaderText="Id" SortExpression="CategoryId" ReadOnly="True" />
      <asp:TemplateColumn HeaderText="Description" SortExpression="CategoryDescrip">
        <ItemTemplate><%# Eval("CategoryDescrip") %></ItemTemplate>
        <EditItemTemplate>
          <asp:TextBox id="edit_CategoryDescrip" runat="server" MaxLength="100" Text='<%# Eval("CategoryDescrip") %>' />
        </EditItemTemplate>
        <FooterTemplate>
          <asp:TextBox id="add_CategoryDescrip" runat="server" MaxLength="100" Visible="False" />
        </FooterTemplate>
      </asp:TemplateColumn>
      <asp:TemplateColumn HeaderText="Default" SortExpression="IsDefault">
        <ItemTemplate>
          <asp:CheckBox id="chkIsDefault" runat="server" Enabled="False" Checked='<%# Eval("IsDefault") %>' />
        </ItemTemplate>
        <EditItemTemplate>
          <asp:CheckBox id="edit_IsDefault" runat="server" Checked='<%# Eval("IsDefault") %>' />
        </EditItemTemplate>
        <FooterTemplate>
          <asp:CheckBox id="add_IsDefault" runat="server" Visible="False" />
        </FooterTemplate>
      </asp:TemplateColumn>
    </Columns>
  </asp:DataGrid>
  <asp:Literal id="litSortField" runat="server" Visible="False" />
  <asp:Literal id="litUpdateFlag" runat="server" Text="N" Visible="False" />
  <p><asp:Button id="butPageItem1" runat="server" Text="Main Menu" OnClick="OnButtonClick" /></p>
  <uc:BottomNav id="MyBottomNav" runat="server" ShowHelpFlag="1" />
</form>
</body>
</html>
