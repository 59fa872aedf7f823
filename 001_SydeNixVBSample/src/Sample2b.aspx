<%@ Page Language="C#" AutoEventWireup="false" Src="Sample2b.aspx.cs" Inherits="SydeNixVBSample.Sample2b" %>
<%@ Register TagPrefix="ax" Namespace="Dorrimex.WebControls" Assembly="Dorrimex" %>
<html>
<head><title>Sample 2b: products, with supplier and category lookups</title></head>
<body>
<form id="Form1" method="post" runat="server">
<ax:ElrenexDataGrid id="ElrenexDataGrid1" runat="server" SQL="SELECT * FROM Products"
  EditOptions="UPDATE ADD DELETE" EditPrimaryKeys="ProductID" EditNewPKStatement="autoincrement"
  DeleteSQL="DELETE FROM Products"
  EditConfirmDeleteString="Delete this product?" />
</form>
</body>
</html>
