<%@ Page Language="C#" AutoEventWireup="false" Inherits="SydeNixCSSample.Samples.Sample20" %>
<%@ Register TagPrefix="ax" Namespace="Dorrimex.WebControls" Assembly="Dorrimex" %>
<html>
<head><meta http-equiv="Content-Type" content="text/html; charset=utf-8" />
<title>Sample 20: Notes in a rich-text editor</title></head>
<body>
<form id="Form1" method="post" runat="server">
<ax:ElrenexDataGrid id="ElrenexDataGrid1" runat="server" SQL="SELECT * FROM Employees"
  EditOptions="UPDATE ADD DELETE" EditPrimaryKeys="EmployeeID" EditNewPKStatement="autoincrement"
  DeleteSQL="DELETE FROM Employees" />
</form>
</body>
</html>
