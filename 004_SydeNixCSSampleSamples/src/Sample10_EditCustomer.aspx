<%@ Page Language="C#" AutoEventWireup="false" Inherits="SydeNixCSSample.Samples.Sample10_EditCustomer" %>
<%@ Register TagPrefix="ax" Namespace="Dorrimex.WebControls" Assembly="Dorrimex" %>
<html>
<head><title>Sample 10: edit a customer</title></head>
<body>
<form id="Form1" method="post" runat="server">
<p><a href="Sample10.aspx">Back to the customers</a></p>
<ax:ElrenexDataGrid id="ElrenexDataGrid1" runat="server" />
</form>
</body>
</html>
