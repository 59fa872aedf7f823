<%@ Page Language="C#" AutoEventWireup="false" Inherits="SydeNixCSSample.Samples.Sample22" %>
<%@ Register TagPrefix="ax" Namespace="Dorrimex.WebControls" Assembly="Dorrimex" %>
<html>
<head><title>Sample 22: images in grid cells</title></head>
<body>
<form id="Form1" method="post" runat="server">
<ax:ElrenexDataGrid id="ElrenexDataGrid1" runat="server"
  SQL="SELECT '' AS MyLink, ProductID, ProductName, Discontinued, '' AS Available FROM Products"
  GridFreeFormatCell="1,#MyLink#,5,#Available#"
  EditSQL="SELECT * FROM Products" EditOptions="UPDATE ADD DELETE" EditPrimaryKeys="ProductID"
  EditNewPKStatement="autoincrement" DeleteSQL="DELETE FROM Products" />
</form>
</body>
</html>
