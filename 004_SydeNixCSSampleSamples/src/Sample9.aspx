<%@ Page Language="C#" AutoEventWireup="false" Inherits="SydeNixCSSample.Samples.Sample9" %>
<%@ Register TagPrefix="ax" Namespace="Dorrimex.WebControls" Assembly="Dorrimex" %>
<html>
<head><title>Sample 9: customers (master) and their orders (detail)</title>
<script type="text/javascript">
// A customer link posts the page with that customer's id.
function setLinkField(id) {
  var f = document.getElementById('Form1');
  f.CustomerId.value = id;
  f.submit();
  return false;
}
</script>
</head>
<body>
<form id="Form1" method="post" runat="server">
<input type="hidden" name="CustomerId" value="<%= Server.HtmlEncode(CustomerId) %>" />
<table><tr>
<td valign="top"><ax:ElrenexDataGrid id="ElrenexDataGrid1" runat="server" /></td>
<td valign="top"><p>Orders of <%= Server.HtmlEncode(CustomerId) %></p><ax:ElrenexDataGrid id="ElrenexDataGrid2" runat="server" /></td>
</tr></table>
</form>
</body>
</html>
