<%@ Control Language="C#" AutoEventWireup="false" Inherits="SydeNixCSSample.Samples.PagerLinkSelector" %>
<%@ Register TagPrefix="gadget" Namespace="Dorrimex.WebGadgets" Assembly="Dorrimex" %>
<gadget:LinkSelector id="LinkSelector1" runat="server" />
