<%@ Page Language="C#" AutoEventWireup="false" Inherits="SydeNixCSSample.Samples.Sample27b" %>
<%@ Register TagPrefix="ax" Namespace="Dorrimex.WebControls" Assembly="Dorrimex" %>
<html>
<head><title>Sample 27b: select a row by clicking it</title></head>
<body>
<form id="Form1" method="post" runat="server">
<ax:ElrenexDataGrid id="ElrenexDataGrid1" runat="server" SQL="SELECT * FROM Products" />
<p>Key: <asp:Label id="Label1" runat="server" /><br />
Product: <asp:Label id="Label2" runat="server" /></p>
</form>
</body>
</html>
