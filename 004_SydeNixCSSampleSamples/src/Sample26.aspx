<%@ Page Language="C#" AutoEventWireup="false" Inherits="SydeNixCSSample.Samples.Sample26" %>
<%@ Register TagPrefix="ax" Namespace="Dorrimex.WebControls" Assembly="Dorrimex" %>
<html>
<head><title>Sample 26: a selection kept across pages</title></head>
<body>
<form id="Form1" method="post" runat="server">
<ax:ElrenexDataGrid id="ElrenexDataGrid1" runat="server"
  SQL="SELECT '' AS ClickMe, ProductID, ProductName FROM Products" GridFreeFormatCell="1,#ClickMe#" />
<p><asp:Button id="ButtonStore" runat="server" Text="Store the checked products" />
<asp:Button id="ButtonClear" runat="server" Text="Clear" /></p>
<p>Selected product IDs:<br /><asp:Label id="Label1" runat="server" /></p>
</form>
</body>
</html>
