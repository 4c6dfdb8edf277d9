<%@ Control Inherits="TfsDemo.ucMenu" AutoEventWireup="false" %>
<table width="100%" cellspacing="0" cellpadding="2" style="background-color:#EEEEEE">
  <tr>
    <td rowspan="2"><asp:Image id="imgLogo" runat="server" AlternateText="Logo" /></td>
    <td align="right">
      <asp:Button id="butToolBarTop1" runat="server" Text="Log Out" CommandArgument="11" OnClick="OnButtonClick" Visible="False" />
      <asp:Literal id="litToolBarTopSep1" runat="server" Text=" | " Visible="False" />
      <asp:Button id="butToolBarTop2" runat="server" Text="My Account" CommandArgument="12" OnClick="OnButtonClick" Visible="False" />
      <asp:Literal id="litToolBarTopSep2" runat="server" Text=" | " Visible="False" />
      <asp:Button id="butToolBarTop3" runat="server" Text="Tools" CommandArgument="13" OnClick="OnButtonClick" Visible="False" />
      <asp:Literal id="litToolBarTopSep3" runat="server" Text=" | " Visible="False" />
      <asp:Button id="butToolBarTop4" runat="server" Text="About" CommandArgument="14" OnClick="OnButtonClick" Visible="False" />
      <asp:Literal id="litToolBarTopSep4" runat="server" Text=" | " Visible="False" />
      <asp:Button id="butToolBarTop5" runat="server" Text="Help" CommandArgument="15" OnClick="OnButtonClick" Visible="False" />
    </td>
  </tr>
  <tr>
    <td align="right">
      <asp:Literal id="litSysInfo1" runat="server" /> &nbsp;
      <asp:Literal id="litSysInfo2" runat="server" /> &nbsp;
      <asp:Literal id="litSysInfo3" runat="server" /> &nbsp;
      <asp:Literal id="litSysInfo4" runat="server" /> &nbsp;
      <asp:Literal id="litSysInfo5" runat="server" />
    </td>
  </tr>
  <tr>
    <td colspan="2">
      <asp:Button id="butToolBarMid1" runat="server" Text="Main Menu" CommandArgument="21" OnClick="OnButtonClick" Visible="False" />
      <asp:Literal id="litToolBarMidSep1" runat="server" Text=" | " Visible="False" />
      <asp:Button id="butToolBarMid2" runat="server" Text="Customer" CommandArgument="22" OnClick="OnButtonClick" Visible="False" />
      <asp:Literal id="litToolBarMidSep2" runat="server" Text=" | " Visible="False" />
      <asp:Button id="butToolBarMid3" runat="server" Text="Category" CommandArgument="23" OnClick="OnButtonClick" Visible="False" />
      <asp:Literal id="litToolBarMidSep3" runat="server" Text=" | " Visible="False" />
      <asp:Button id="butToolBarMid4" runat="server" Text="Lookup" CommandArgument="24" OnClick="OnButtonClick" Visible="False" />
      <asp:Literal id="litToolBarMidSep4" runat="server" Text=" | " Visible="False" />
      <asp:Button id="butToolBarMid5" runat="server" Text="Reports" CommandArgument="25" OnClick="OnButtonClick" Visible="False" />
      <asp:Literal id="litToolBarMidSep5" runat="server" Text=" | " Visible="False" />
      <asp:Button id="butToolBarMid6" runat="server" Text="Admin" CommandArgument="26" OnClick="OnButtonClick" Visible="False" />
    </td>
  </tr>
</table>
