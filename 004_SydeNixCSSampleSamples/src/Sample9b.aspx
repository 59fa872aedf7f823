<%@ Page Language="C#" AutoEventWireup="false" Inherits="SydeNixCSSample.Samples.Sample9b" %>
<%@ Register TagPrefix="ax" Namespace="Dorrimex.WebControls" Assembly="Dorrimex" %>
<html>
<head><title>Sample 9b: click a customer row to see the orders</title></head>
<body>
<form id="Form1" method="post" runat="server">
<table><tr>
<td valign="top"><ax:ElrenexDataGrid id="ElrenexDataGrid1" runat="server"
  SQL="SELECT CustomerID, CompanyName FROM Customers" EditPrimaryKeys="CustomerID"
  OrderByFields="2" GridDisplayIndex="false" RowRollOverEffect="true" /></td>
<td valign="top"><ax:ElrenexDataGrid id="ElrenexDataGrid2" runat="server" UseDataBinding="true"
  GridFieldsHide="1" EditSQL="SELECT * FROM Orders" DeleteSQL="DELETE FROM Orders" EditOptions="ALL NOVIEW"
  EditNewPKStatement="autoincrement" DisplayExcelIcon="false" EditPrimaryKeys="OrderID"
  FormFieldsHide="1,2" FormCellWidths="100,400" EditFieldsReadOnly="1,2" DisplayNavBar="both"
  RowRollOverEffect="true" RowClickAction="openform" GridDisplayIndex="false" /></td>
</tr></table>
</form>
</body>
</html>
