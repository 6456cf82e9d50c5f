<%@ Control Language="VB" Inherits="OblaRex.productInfo_Page" %>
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
<p><b><%# hf.ShowPrices(XPath("products/product/@min-price"), XPath("products/product/@max-price")) %></b></p>
<p><%# XPath("products/product/description") %> <a href="f~p-<%# XPath("products/product/@id") & Constans.Ext %>">Full description</a></p>
<h3>Specifications</h3>
<table class="specs">
<asp:Repeater runat="server" DataSource='<%# XPathSelect("products/product[1]/specs/spec") %>'><ItemTemplate><tr><td><%# XPath("@name") %></td><td><%# XPath("@value") %></td></tr>
</ItemTemplate></asp:Repeater>
</table>
<p><a href="p~p-<%# XPath("products/product/@id") & Constans.Ext %>">Compare prices</a> | <a href="r~p-<%# XPath("products/product/@id") & "~b-" & XPath("products/product/@category-id") & AmazonItemID & Constans.Ext %>">Reviews</a></p>
</ItemTemplate></asp:Repeater>
