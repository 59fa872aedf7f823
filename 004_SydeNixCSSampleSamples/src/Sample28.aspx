<%@ Page Language="C#" AutoEventWireup="false" Inherits="SydeNixCSSample.Samples.Sample28" %>
<%@ Register TagPrefix="ax" Namespace="Dorrimex.WebControls" Assembly="Dorrimex" %>
<html>
<head><title>Sample 28: products, editable; the name is required</title></head>
<body>
<form id="Form1" method="post" runat="server">
<ax:ElrenexDataGrid id="ElrenexDataGrid1" runat="server" SQL="SELECT * FROM Products"
  EditOptions="UPDATE ADD DELETE" EditPrimaryKeys="ProductID" EditNewPKStatement="autoincrement"
  DeleteSQL="DELETE FROM Products" />
</form>
</body>
</html>
