<%@ Page Language="C#" AutoEventWireup="false" Inherits="SydeNixCSSample.Samples.Sample8b" %>
<%@ Register TagPrefix="ax" Namespace="Dorrimex.WebControls" Assembly="Dorrimex" %>
<html>
<head><title>Sample 8b: click a product row to edit it</title></head>
<body>
<form id="Form1" method="post" runat="server">
<table><tr>
<td valign="top"><ax:ElrenexDataGrid id="ElrenexDataGrid1" runat="server"
  SQL="SELECT ProductID, ProductName FROM Products" EditPrimaryKeys="ProductID"
  OrderByFields="2" GridDisplayIndex="false" RowRollOverEffect="true" /></td>
<td valign="top"><ax:ElrenexDataGrid id="ElrenexDataGrid2" runat="server" UseDataBinding="true"
  DisplayType="form" EditOptions="ALL NOVIEW" EditSQL="SELECT * FROM Products" DeleteSQL="DELETE FROM Products"
  EditPrimaryKeys="ProductID" EditNewPKStatement="autoincrement" FormFieldsHide="ProductID"
  DisplayNavBar="none" DisplayRecordsPerPageSelect="false" /></td>
</tr></table>
</form>
</body>
</html>
