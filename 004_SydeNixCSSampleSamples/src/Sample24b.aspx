<%@ Page Language="C#" AutoEventWireup="false" Inherits="SydeNixCSSample.Samples.Sample24b" %>
<%@ Register TagPrefix="ax" Namespace="Dorrimex.WebControls" Assembly="Dorrimex" %>
<%@ Register TagPrefix="uc" TagName="SkinChooser" Src="SkinChooser.ascx" %>
<html>
<head><title>Sample 24b: skins: a style sheet and an image folder</title>
<link rel="stylesheet" type="text/css" href="<%= SkinChooser1.SelectedStyleSheet %>.css" />
</head>
<body>
<form id="Form1" method="post" runat="server">
<p><uc:SkinChooser id="SkinChooser1" runat="server" /></p>
<ax:ElrenexDataGrid id="ElrenexDataGrid1" runat="server" SQL="SELECT * FROM Products"
  EditOptions="UPDATE ADD DELETE" EditPrimaryKeys="ProductID" EditNewPKStatement="autoincrement"
  DeleteSQL="DELETE FROM Products" />
</form>
</body>
</html>
