<%@ Page Language="C#" AutoEventWireup="false" Inherits="SydeNixVBSample.Sample1" %>
<%@ Register TagPrefix="ax" Namespace="Dorrimex.WebControls" Assembly="Dorrimex" %>
<html>
<head><title>Sample 1: the simplest grid</title></head>
<body>
<form id="Form1" method="post" runat="server">
<ax:ElrenexDataGrid id="ElrenexDataGrid1" runat="server" SQL="SELECT * FROM Products" />
</form>
</body>
</html>
