<%@ Page Language="C#" AutoEventWireup="false" Inherits="SydeNixCSSample.Samples.Calendar" %>
<html>
<head><title>Pick a date</title>
<script type="text/javascript">
function CloseWindow() { window.close(); }
</script>
</head>
<body>
<form id="Calendar" method="post" runat="server">
<asp:DropDownList id="MonthSelect" runat="server" AutoPostBack="True" />
<asp:DropDownList id="YearSelect" runat="server" AutoPostBack="True" />
<asp:Calendar id="Cal" runat="server" />
<p>Date: <asp:Label id="lblDate" runat="server" /></p>
<input type="hidden" id="datechosen" runat="server" />
<asp:Button id="OKButton" runat="server" Text="OK" />
<asp:Button id="CancelButton" runat="server" Text="Cancel" />
</form>
<script type="text/javascript">
// The OK button reads document.Calendar.datechosen; a form is found on document by name only.
if (!document.Calendar) document.Calendar = document.getElementById('Calendar');
</script>
</body>
</html>
