<%@ Page Language="C#" AutoEventWireup="false" Inherits="SydeNixCSSample.Samples.Sample15" %>
<%@ Register TagPrefix="ax" Namespace="Dorrimex.WebControls" Assembly="Dorrimex" %>
<html>
<head><title>Sample 15: a filter form narrowing the products</title></head>
<body>
<form id="Form1" method="post" runat="server">
<p>Product name starts with <input type="text" id="ProductName" runat="server" />
Supplier ID <input type="text" id="SupplierID" runat="server" size="5" />
<asp:Button id="Search" runat="server" Text="Search" /></p>
<ax:ElrenexDataGrid id="ElrenexDataGrid1" runat="server" />
</form>
</body>
</html>
