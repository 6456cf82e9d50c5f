<%@ Control Language="VB" Inherits="OblaRex.productInfo_Page" %>
<%@ Register TagPrefix="uc" TagName="LogoSearchBox" Src="LogoSearchBox.ascx" %>
<%@ Register TagPrefix="uc" TagName="NavString" Src="NavString.ascx" %>
<% SetXmlDataSource1() %>
<uc:LogoSearchBox runat="server" />
<uc:NavString ID="nav" runat="server" />
<asp:XmlDataSource ID="XmlDataSource1" runat="server" XPath="dsp/result" />
<asp:Repeater ID="MyRepeater" runat="server" DataSourceID="XmlDataSource1"><ItemTemplate>
<%# nav.SetVars(XPath("top-level-form/@id"), XPath("top-level-form/@name"), XPath("parent-form/@id"), XPath("parent-form/@name"), XPath("form/@id"), XPath("form/@name"), XPath("form/@url"), XPath("@type"), "", XPath("products/product/@title")) %>
<h1><%# HttpUtility.HtmlEncode(XPath("products/product/@title")) %></h1>
<p class="full-description"><%# XPath("products/product/full-description") %></p>
<p><a href="p~p-<%# XPath("products/product/@id") & Constans.Ext %>">Compare prices</a> | <a href="i~p-<%# XPath("products/product/@id") & Constans.Ext %>">Product details</a></p>
</ItemTemplate></asp:Repeater>
