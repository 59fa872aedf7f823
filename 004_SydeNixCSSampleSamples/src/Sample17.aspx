<%@ Page Language="C#" AutoEventWireup="false" Inherits="SydeNixCSSample.Samples.Sample17" %>
<%@ Register TagPrefix="ax" Namespace="Dorrimex.WebControls" Assembly="Dorrimex" %>
<html>
<head><title>Sample 17: a category and its products</title></head>
<body>
<form id="Form1" method="post" runat="server">
<ax:ElrenexDataGrid id="ElrenexDataGrid1" runat="server" SQL="SELECT * FROM Categories" RecordsPerPage="1" />
<p>Products of this category:</p>
<ax:ElrenexDataGrid id="ElrenexDataGrid2" runat="server" EditSQL="SELECT * FROM Products"
  EditOptions="UPDATE ADD DELETE" EditPrimaryKeys="ProductID" EditNewPKStatement="autoincrement"
  DeleteSQL="DELETE FROM Products" />
</form>
</body>
</html>
