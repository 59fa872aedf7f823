<%@ Page Language="C#" AutoEventWireup="false" Inherits="SydeNixCSSample.Samples.Sample19" %>
<%@ Register TagPrefix="ax" Namespace="Dorrimex.WebControls" Assembly="Dorrimex" %>
<html>
<head><title>Sample 19: a server-side check before the save</title></head>
<body>
<form id="Form1" method="post" runat="server">
<asp:Label id="ErrorMessageLabel" runat="server" />
<ax:ElrenexDataGrid id="ElrenexDataGrid1" runat="server" SQL="SELECT * FROM Employees"
  EditOptions="UPDATE ADD DELETE" EditPrimaryKeys="EmployeeID" EditNewPKStatement="autoincrement"
  DeleteSQL="DELETE FROM Employees" />
</form>
</body>
</html>
