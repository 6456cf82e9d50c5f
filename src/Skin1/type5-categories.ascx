<%@ Control Language="VB" Inherits="OblaRex.type5Categories_Page" %>
<%@ Register TagPrefix="uc" TagName="LogoSearchBox" Src="LogoSearchBox.ascx" %>
<%@ Register TagPrefix="uc" TagName="NavString" Src="NavString.ascx" %>
<uc:LogoSearchBox runat="server" />
<% SetXmlDataSource1() %>
<uc:NavString ID="nav" runat="server" />
<asp:XmlDataSource ID="XmlDataSource1" runat="server" XPath="dsp/result" />
<asp:Repeater ID="MyRepeater" runat="server" DataSourceID="XmlDataSource1"><ItemTemplate>
<%# nav.SetVars("", "", "", "", "", "", "", XPath("@type"), XPath("keyword"), "") %><%# SetCategoriesNumber(XPath("total-categories")) %>
<h2><%# XPath("keyword") %> was found in <%# XPath("total-categories") %> categories</h2>
<table class="categories"><tr><td valign="top">
<asp:Repeater runat="server" DataSource='<%# XPathSelect("categories/category") %>'><ItemTemplate><%# If(Container.ItemIndex > 0 AndAlso Container.ItemIndex Mod (CategoriesNumber + 1) = 0, "</td><td valign=""top"">", "") %>
<h3><a href="<%# CreateUrl(XPath("@url"), XPath("@name")) %>"><%# XPath("@name") %></a></h3>
<asp:Repeater runat="server" DataSource='<%# XPathSelect("offer") %>'><ItemTemplate><p><%# HttpUtility.HtmlEncode(XPath("@title")) %> from <%# XPath("@store") %>: <b><%# hf.AddCurrencySign(XPath("@price")) %></b> <a class="buy" href="<%# hf.CreateBuyLink(XPath("offer-url"), "") %>">Buy</a></p>
</ItemTemplate></asp:Repeater>
</ItemTemplate></asp:Repeater>
</td></tr></table>
</ItemTemplate></asp:Repeater>
