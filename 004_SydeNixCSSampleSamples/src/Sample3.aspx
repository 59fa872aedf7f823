<%@ Page Language="C#" AutoEventWireup="false" Inherits="SydeNixCSSample.Samples.Sample3" %>
<%@ Register TagPrefix="ax" Namespace="Dorrimex.WebControls" Assembly="Dorrimex" %>
<html>
<head><title>Sample 3: add, edit and delete products</title></head>
<body>
<form id="Form1" method="post" runat="server">
<ax:ElrenexDataGrid id="ElrenexDataGrid1" runat="server" SQL="SELECT * FROM Products"
  EditOptions="UPDATE ADD DELETE" EditPrimaryKeys="ProductID" EditNewPKStatement="autoincrement"
  DeleteSQL="DELETE FROM Products" EditConfirmDeleteString="Delete this product?" />
</form>
</body>
</html>
