<%@ Page Language="C#" AutoEventWireup="false" Inherits="SydeNixVBSample.Sample11" %>
<%@ Register TagPrefix="ax" Namespace="Dorrimex.WebControls" Assembly="Dorrimex" %>
<html>
<head><title>Sample 11: employees, with lookup and defaults</title></head>
<body>
<form id="Form1" method="post" runat="server">
<ax:ElrenexDataGrid id="ElrenexDataGrid1" runat="server" SQL="SELECT * FROM Employees"
  EditOptions="UPDATE ADD DELETE" EditPrimaryKeys="EmployeeID" EditNewPKStatement="autoincrement"
  DeleteSQL="DELETE FROM Employees"
  EditConfirmDeleteString="Delete this employee?" />
</form>
</body>
</html>
