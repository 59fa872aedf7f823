<%@ Page Language="C#" AutoEventWireup="false" Inherits="SydeNixCSSample.Samples.Sample27" %>
<%@ Register TagPrefix="ax" Namespace="Dorrimex.WebControls" Assembly="Dorrimex" %>
<html>
<head><title>Sample 27: select a row, then post it</title>
<script type="text/javascript">
function selectRow(tr, id) {
  document.getElementById('ElrenexDataGrid1RowId').value = 'row_' + id;
  document.getElementById('ElrenexDataGrid1DataVal').value = id;
  var rows = tr.parentNode.getElementsByTagName('tr');
  for (var i = 0; i < rows.length; i++) rows[i].style.backgroundColor = '';
  tr.style.backgroundColor = '#ffff99';
}
</script>
</head>
<body>
<form id="Form1" method="post" runat="server">
<ax:ElrenexDataGrid id="ElrenexDataGrid1" runat="server" SQL="SELECT * FROM Products"
  GridTRTag='onclick="selectRow(this, ##ProductID##)"' />
<input type="hidden" id="ElrenexDataGrid1RowId" name="ElrenexDataGrid1RowId" />
<input type="hidden" id="ElrenexDataGrid1DataVal" name="ElrenexDataGrid1DataVal" />
<p><input type="submit" value="Post the selected row" /></p>
<p>Row: <asp:Label id="Label1" runat="server" /><br />
Value: <asp:Label id="Label2" runat="server" /><br />
Product: <asp:Label id="Label3" runat="server" /></p>
</form>
</body>
</html>
