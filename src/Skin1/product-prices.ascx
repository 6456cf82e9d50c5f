<%@ Control Language="VB" Inherits="OblaRex.ProductPrices_Page" %>
<%@ Register TagPrefix="uc" TagName="LogoSearchBox" Src="LogoSearchBox.ascx" %>
<%@ Register TagPrefix="uc" TagName="NavString" Src="NavString.ascx" %>
<%@ Register TagPrefix="uc" TagName="SortLinks" Src="SortLinks.ascx" %>
<% SetXmlDataSource1() %>
<uc:LogoSearchBox runat="server" />
<uc:NavString ID="nav" runat="server" />
<form method="get">Zip code: <input type="text" name="ZipCode" size="6" value="<%= ZipCode %>" /> <input type="submit" value="Go" /></form>
<asp:XmlDataSource ID="XmlDataSource1" runat="server" XPath="dsp/result" />
<asp:Repeater ID="MyRepeater" runat="server" DataSourceID="XmlDataSource1"><ItemTemplate>
<%# nav.SetVars(XPath("top-level-form/@id"), XPath("top-level-form/@name"), XPath("parent-form/@id"), XPath("parent-form/@name"), XPath("form/@id"), XPath("form/@name"), XPath("form/@url"), XPath("@type"), "", XPath("product/@title")) %>
<%# SetBEFID(XPath("product/@category-id")) %><%# SetAmazonItemID() %>
<h1><%# HttpUtility.HtmlEncode(XPath("product/@title")) %></h1>
<img src="<%# XPath("product/@image") %>" alt="" width="120" />
<p><%# XPath("product/description") %></p>
<p><a href="i~p-<%# XPath("product/@id") & Constans.Ext %>">Product details</a> | <a href="r~p-<%# XPath("product/@id") & "~b-" & BEFID & AmazonItemID & Constans.Ext %>">Reviews</a></p>
<uc:SortLinks runat="server" SortString="1Store--2,2Price--1" DefaultSortType="1" CategoryFormUrl='<%# XPath("product/@url") %>' />
<%# ResetID("") %>
<table class="prices">
<asp:Repeater runat="server" DataSource='<%# XPathSelect("store-offers/store-offer") %>'><ItemTemplate><%# AddID("") %>
<tr><td><%# i %>.</td><td><%# XPath("@store") %></td><td><b><%# hf.AddCurrencySign(XPath("@price")) %></b></td><td><a class="buy" href="<%# CreateBuyLink(XPath("offer-url")) %>">Buy at <%# XPath("@store") %></a></td></tr>
</ItemTemplate></asp:Repeater>
</table>
</ItemTemplate></asp:Repeater>
