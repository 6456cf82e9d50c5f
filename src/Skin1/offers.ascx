<%@ Control Language="VB" Inherits="OblaRex.offer_Page" %>
<%@ Register TagPrefix="uc" TagName="LogoSearchBox" Src="LogoSearchBox.ascx" %>
<%@ Register TagPrefix="uc" TagName="NavString" Src="NavString.ascx" %>
<%@ Register TagPrefix="uc" TagName="pagination" Src="pagination.ascx" %>
<%@ Register TagPrefix="uc" TagName="pagination_mini" Src="pagination_mini.ascx" %>
<% SetXmlDataSource1() %>
<uc:LogoSearchBox runat="server" />
<uc:NavString ID="nav" runat="server" />
<form method="get">Zip code: <input type="text" name="ZipCode" size="6" value="<%= ZipCode %>" /> <input type="submit" value="Go" /></form>
<asp:XmlDataSource ID="XmlDataSource1" runat="server" XPath="dsp/result" />
<asp:Repeater ID="MyRepeater" runat="server" DataSourceID="XmlDataSource1"><ItemTemplate>
<%# nav.SetVars(XPath("top-level-form/@id"), XPath("top-level-form/@name"), XPath("parent-form/@id"), XPath("parent-form/@name"), XPath("form/@id"), XPath("form/@name"), XPath("form/@url"), XPath("@type"), XPath("keyword"), "") %>
<asp:Repeater runat="server" DataSource='<%# XPathSelect("breadcrumbs/breadcrumb") %>'><ItemTemplate><%# nav.CreateNavStringFromBreadCrumbs(XPath("@type"), XPath("@search-phrase"), XPath("@result-phrase"), XPath("@url-value"), XPath("@display-value")) %></ItemTemplate></asp:Repeater>
<uc:pagination_mini runat="server" TotalMatches='<%# XPath("total-matches") %>' />
<div><%# SetViewType(XPath("form/@id"), XPath("form/@url")) %></div>
<asp:Repeater runat="server" DataSource='<%# XPathSelect("store-offers/store-offer") %>'><HeaderTemplate><table class="offers <%# ViewType %>"></HeaderTemplate><ItemTemplate>
<tr><td><b><%# HttpUtility.HtmlEncode(XPath("@title")) %></b><%# If(ViewType = "text", "", "<br />from " & XPath("@store")) %></td>
<td><%# If(ViewType = "grid", XPath("@store"), "") %></td><td><b><%# hf.AddCurrencySign(XPath("@price")) %></b></td>
<td><a class="buy" href="<%# hf.CreateBuyLink(XPath("offer-url"), "") %>">Buy</a></td></tr>
</ItemTemplate><FooterTemplate></table></FooterTemplate></asp:Repeater>
<uc:pagination runat="server" NextWord="See next " NextArrow=" &raquo;" CategoryFormID='<%# XPath("form/@id") %>' CategoryFormUrl='<%# XPath("form/@url") %>' TotalMatches='<%# XPath("total-matches") %>' />
</ItemTemplate></asp:Repeater>
