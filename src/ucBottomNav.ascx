<%@ Control Inherits="TfsDemo.ucBottomNav" AutoEventWireup="false" %>
<hr />
<p>
  Loaded at: <asp:Literal id="litLoadedAt" runat="server" />
  <asp:HyperLink id="hlHelpLink" runat="server" NavigateUrl="Help.aspx" Target="_blank" Visible="False">Help</asp:HyperLink>
  <asp:HyperLink id="hlAboutLink" runat="server" NavigateUrl="About.aspx" Visible="False">About</asp:HyperLink>
</p>
