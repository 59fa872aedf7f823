<%@ Page Language="C#" AutoEventWireup="false" Inherits="SydeNixCSSample.Samples.Sample8" %>
<%@ Register TagPrefix="ax" Namespace="Dorrimex.WebControls" Assembly="Dorrimex" %>
<html>
<head><title>Sample 8: products (master) and the picked product (detail)</title>
<script type="text/javascript">
// A product link posts the page with that product's id.
function setLinkField(id) {
  var f = document.getElementById('Form1');
  f.ProductId.value = id;
  f.submit();
  return false;
}
</script>
</head>
<body>
<form id="Form1" method="post" runat="server">
<input type="hidden" name="ProductId" value="<%= Server.HtmlEncode(ProductId) %>" />
<table><tr>
<td valign="top"><ax:ElrenexDataGrid id="ElrenexDataGrid1" runat="server" /></td>
<td valign="top"><p>Product <%= Server.HtmlEncode(ProductId) %></p><ax:ElrenexDataGrid id="ElrenexDataGrid2" runat="server" /></td>
</tr></table>
</form>
</body>
</html>
