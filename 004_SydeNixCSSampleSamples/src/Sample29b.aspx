<%@ Page Language="C#" AutoEventWireup="false" Inherits="SydeNixCSSample.Samples.Sample29b" %>
<%@ Register TagPrefix="ax" Namespace="Dorrimex.WebControls" Assembly="Dorrimex" %>
<%@ Register TagPrefix="gadget" Namespace="Dorrimex.WebGadgets" Assembly="Dorrimex" %>
<html>
<head><title>Sample 29b: products filtered by first letter</title></head>
<body>
<form id="Form1" method="post" runat="server">
<p>Name: <gadget:LinkSelector id="LinkSelector1" runat="server" SelectedItem="All">
<gadget:LinkItem Value="A" /> <gadget:LinkItem Value="B" /> <gadget:LinkItem Value="C" /> <gadget:LinkItem Value="D" /> <gadget:LinkItem Value="E" /> <gadget:LinkItem Value="F" /> <gadget:LinkItem Value="G" /> <gadget:LinkItem Value="H" /> <gadget:LinkItem Value="I" />
<gadget:LinkItem Value="J" /> <gadget:LinkItem Value="K" /> <gadget:LinkItem Value="L" /> <gadget:LinkItem Value="M" /> <gadget:LinkItem Value="N" /> <gadget:LinkItem Value="O" /> <gadget:LinkItem Value="P" /> <gadget:LinkItem Value="Q" /> <gadget:LinkItem Value="R" />
<gadget:LinkItem Value="S" /> <gadget:LinkItem Value="T" /> <gadget:LinkItem Value="U" /> <gadget:LinkItem Value="V" /> <gadget:LinkItem Value="W" /> <gadget:LinkItem Value="X" /> <gadget:LinkItem Value="Y" /> <gadget:LinkItem Value="Z" /> <gadget:LinkItem Value="All" />
</gadget:LinkSelector></p>
<ax:ElrenexDataGrid id="ElrenexDataGrid1" runat="server" />
</form>
</body>
</html>
