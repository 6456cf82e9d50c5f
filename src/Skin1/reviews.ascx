<%@ Control Language="VB" Inherits="OblaRex.reviews_Page" %>
<%@ Register TagPrefix="uc" TagName="LogoSearchBox" Src="LogoSearchBox.ascx" %>
<%@ Register TagPrefix="uc" TagName="NavString" Src="NavString.ascx" %>
<% SetXmlDataSource1() %>
<uc:LogoSearchBox runat="server" />
<uc:NavString ID="nav" runat="server" />
<asp:XmlDataSource ID="XmlDataSource1" runat="server" XPath="dsp/result" />
<asp:Repeater ID="MyRepeater" runat="server" DataSourceID="XmlDataSource1"><ItemTemplate>
<%# nav.SetVars(XPath("top-level-form/@id"), XPath("top-level-form/@name"), XPath("parent-form/@id"), XPath("parent-form/@name"), XPath("form/@id"), XPath("form/@name"), XPath("form/@url"), XPath("@type"), "", XPath("products/product/@title")) %>
<%# SetAmazonItemID(XPath("products/product/@category-id")) %>
<h1><%# HttpUtility.HtmlEncode(XPath("products/product/@title")) %></h1>
<img src="<%# XPath("products/product/@image") %>" alt="" width="120" />
<p><a href="p~p-<%# XPath("products/product/@id") & Constans.Ext %>">Compare prices</a> | <a href="i~p-<%# XPath("products/product/@id") & Constans.Ext %>">Product details</a></p>
</ItemTemplate></asp:Repeater>
<h2>Customer reviews</h2>
<% SetAmazonXmlDataSource() %>
<asp:XmlDataSource ID="AmazonXmlDataSource" runat="server" XPath="ItemLookupResponse/Items/Item" />
<asp:Repeater ID="AmazonRepeater" runat="server" DataSourceID="AmazonXmlDataSource"><ItemTemplate>
<p><%# GetMiniPaginationForReviews(XPath("CustomerReviews/TotalReviews")) %></p>
<asp:Repeater runat="server" DataSource='<%# XPathSelect("CustomerReviews/Review") %>'><ItemTemplate>
<div class="review"><b><%# XPath("Summary") %></b> - rated <%# XPath("Rating") %> of 5<br />by <%# XPath("Reviewer") %> on <%# XPath("Date") %><p><%# XPath("Content") %></p></div>
</ItemTemplate></asp:Repeater>
<table width="100%"><tr><td width="30%"></td><%# GetPaginationForReviews(XPath("CustomerReviews/TotalReviews")) %></table>
</ItemTemplate></asp:Repeater>
