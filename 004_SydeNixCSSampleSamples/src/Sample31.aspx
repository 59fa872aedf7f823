<%@ Page Language="C#" AutoEventWireup="false" Inherits="SydeNixCSSample.Samples.Sample31" %>
<%@ Register TagPrefix="ax" Namespace="Dorrimex.WebControls" Assembly="Dorrimex" %>
<%@ Register TagPrefix="uc" TagName="PagerLinkSelector" Src="PagerLinkSelector.ascx" %>
<html>
<head><title>Sample 31: the grid paged by two link pagers</title></head>
<body>
<form id="Form1" method="post" runat="server">
<p><uc:PagerLinkSelector id="Pager1" runat="server" /></p>
<ax:ElrenexDataGrid id="ElrenexDataGrid1" runat="server" SQL="SELECT * FROM Products" RecordsPerPage="5"
  EditOptions="UPDATE ADD DELETE" EditPrimaryKeys="ProductID" EditNewPKStatement="autoincrement"
  DeleteSQL="DELETE FROM Products" />
<p><uc:PagerLinkSelector id="Pager2" runat="server" /></p>
</form>
</body>
</html>
