<%@ Page Language="C#" AutoEventWireup="false" Inherits="SydeNix2002VBSample.Sample10" %>
<%@ Register TagPrefix="ax" Namespace="Dorrimex.WebControls" Assembly="Dorrimex" %>
<html>
<head><title>Sample 10: customers, each linked to its edit page</title></head>
<body>
<form id="Form1" method="post" runat="server">
<ax:ElrenexDataGrid id="ElrenexDataGrid1" runat="server" SQL="SELECT CompanyName, CustomerID, ContactName, City, Country FROM Customers" />
</form>
</body>
</html>
