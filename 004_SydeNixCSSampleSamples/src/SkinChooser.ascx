<%@ Control Language="C#" AutoEventWireup="false" Inherits="SydeNixCSSample.Samples.SkinChooser" %>
Style sheet:
<asp:DropDownList id="ddlElrenexStyle" runat="server" AutoPostBack="True">
  <asp:ListItem Value="XPGrid1">XP blue</asp:ListItem>
  <asp:ListItem Value="Classic">Classic grey</asp:ListItem>
</asp:DropDownList>
Images:
<asp:DropDownList id="ddlImgDir" runat="server" AutoPostBack="True">
  <asp:ListItem Value="xp">xp</asp:ListItem>
  <asp:ListItem Value="classic">classic</asp:ListItem>
</asp:DropDownList>
