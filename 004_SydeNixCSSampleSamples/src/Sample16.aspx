<%@ Page Language="C#" AutoEventWireup="false" Inherits="SydeNixCSSample.Samples.Sample16" %>
<%@ Register TagPrefix="ax" Namespace="Dorrimex.WebControls" Assembly="Dorrimex" %>
<html>
<head><title>Sample 16: a filter form with server controls and data binding</title></head>
<body>
<form id="Form1" method="post" runat="server">
<p>Product name starts with <asp:TextBox id="ProductName" runat="server" />
Supplier ID <asp:TextBox id="SupplierID" runat="server" Columns="5" />
<asp:Button id="Search" runat="server" Text="Search" /></p>
<ax:ElrenexDataGrid id="ElrenexDataGrid1" runat="server" />
</form>
</body>
</html>
