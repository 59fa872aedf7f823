<%@ Page Language="C#" AutoEventWireup="false" Inherits="SydeNixCSSample.Samples.Sample30" %>
<%@ Register TagPrefix="ax" Namespace="Dorrimex.WebControls" Assembly="Dorrimex" %>
<html>
<head><meta http-equiv="Content-Type" content="text/html; charset=utf-8" />
<title>Sample 30: the grid's language</title></head>
<body>
<form id="Form1" method="post" runat="server">
<asp:RadioButtonList id="RadioButtonList1" runat="server" RepeatDirection="Horizontal">
  <asp:ListItem Value="es-ES">Español</asp:ListItem>
  <asp:ListItem Value="fr-FR">Français</asp:ListItem>
  <asp:ListItem Value="en-US">English</asp:ListItem>
</asp:RadioButtonList>
<p><asp:CheckBox id="showCatalan" runat="server" AutoPostBack="True" Text="Català (from ~/resources/)" /></p>
<p>Own text for "Records per page": <asp:TextBox id="customText" runat="server" />
<asp:Button id="ok" runat="server" Text="OK" /></p>
<ax:ElrenexDataGrid id="ElrenexDataGrid1" runat="server" SQL="SELECT * FROM Products"
  EditOptions="UPDATE ADD DELETE" EditPrimaryKeys="ProductID" EditNewPKStatement="autoincrement"
  DeleteSQL="DELETE FROM Products" />
</form>
</body>
</html>
