<%@ Page Language="C#" AutoEventWireup="false" Inherits="SydeNixCSSample.Samples.Sample18" %>
<%@ Register TagPrefix="ax" Namespace="Dorrimex.WebControls" Assembly="Dorrimex" %>
<html>
<head><title>Sample 18: columns styled in the grid and in the form</title></head>
<body>
<form id="Form1" method="post" runat="server">
<ax:ElrenexDataGrid id="ElrenexDataGrid1" runat="server"
  SQL="SELECT ProductID, ProductName, SupplierID, CategoryID, UnitPrice, QuantityPerUnit FROM Products"
  GridFreeFormatCell="6,#QuantityPerUnit#" />
</form>
</body>
</html>
