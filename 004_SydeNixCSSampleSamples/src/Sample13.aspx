<%@ Page Language="C#" AutoEventWireup="false" Inherits="SydeNixCSSample.Samples.Sample13" %>
<%@ Register TagPrefix="ax" Namespace="Dorrimex.WebControls" Assembly="Dorrimex" %>
<html>
<head><title>Sample 13: a grid fed by a stored procedure</title></head>
<body>
<form id="Form1" method="post" runat="server">
<ax:ElrenexDataGrid id="ElrenexDataGrid1" runat="server" />
</form>
</body>
</html>
