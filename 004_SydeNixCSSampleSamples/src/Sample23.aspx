<%@ Page Language="C#" AutoEventWireup="false" Inherits="SydeNixCSSample.Samples.Sample23" %>
<%@ Register TagPrefix="ax" Namespace="Dorrimex.WebControls" Assembly="Dorrimex" %>
<html>
<head><title>Sample 23: a calendar button beside the date fields</title>
<script type="text/javascript">
function OpenCalendar(fieldId) {
  var f = document.forms[0], el = document.getElementById(fieldId);
  window.open('Calendar.aspx?selected=' + encodeURIComponent(el ? el.value : '') + '&id=' + encodeURIComponent(fieldId) +
    '&formname=' + encodeURIComponent(f.name || f.id), 'calendar', 'width=280,height=320');
}
function SetDate(formname, id, value) {
  var el = document.getElementById(id);
  if (el) el.value = value;
}
</script>
</head>
<body>
<form id="Form1" method="post" runat="server">
<ax:ElrenexDataGrid id="ElrenexDataGrid1" runat="server" SQL="SELECT * FROM Employees"
  EditOptions="UPDATE ADD DELETE" EditPrimaryKeys="EmployeeID" EditNewPKStatement="autoincrement"
  DeleteSQL="DELETE FROM Employees" />
</form>
</body>
</html>
