<%@ Page Language="C#" AutoEventWireup="false" Inherits="SydeNixCSSample.Samples.Sample21" %>
<%@ Register TagPrefix="ax" Namespace="Dorrimex.WebControls" Assembly="Dorrimex" %>
<html>
<head><title>Sample 21: a grid bound to a DataTable, edited through EditSQL</title></head>
<body>
<form id="Form1" method="post" runat="server">
<ax:ElrenexDataGrid id="ElrenexDataGrid1" runat="server" EditSQL="SELECT * FROM Employees"
  EditOptions="UPDATE ADD DELETE" EditPrimaryKeys="EmployeeID" EditNewPKStatement="autoincrement"
  DeleteSQL="DELETE FROM Employees" />
</form>
</body>
</html>
