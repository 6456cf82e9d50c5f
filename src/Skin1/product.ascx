<%@ Control Language="VB" Inherits="OblaRex.product_Page" %>
<%@ Register TagPrefix="uc" TagName="LogoSearchBox" Src="LogoSearchBox.ascx" %>
<%@ Register TagPrefix="uc" TagName="NavString" Src="NavString.ascx" %>
<%@ Register TagPrefix="uc" TagName="SortLinks" Src="SortLinks.ascx" %>
<%@ Register TagPrefix="uc" TagName="pagination" Src="pagination.ascx" %>
<%@ Register TagPrefix="uc" TagName="pagination_mini" Src="pagination_mini.ascx" %>
<%@ Register TagPrefix="ob" Namespace="OblaRex" Assembly="OblaRex" %>
<uc:LogoSearchBox runat="server" />
<div id="tip" style="display:none;position:absolute;background:#ffffe0;border:1px solid #999;padding:4px"></div>
<script type="text/javascript">
var tipX = 0, tipY = 0;
document.onmousemove = function (e) { tipX = e.pageX; tipY = e.pageY; };
function ddrivetip(text, width) { var t = document.getElementById("tip"); t.innerHTML = text; t.style.width = width + "px"; t.style.left = (tipX + 12) + "px"; t.style.top = (tipY + 12) + "px"; t.style.display = "block"; }
function hideddrivetip() { document.getElementById("tip").style.display = "none"; }
</script>
<% SetXmlDataSource1() %>
<uc:NavString ID="nav" runat="server" />
<ob:selvadorAttributeList ID="attrs" runat="server" />
<asp:XmlDataSource ID="XmlDataSource1" runat="server" XPath="dsp/result" />
<asp:Repeater ID="MyRepeater" runat="server" DataSourceID="XmlDataSource1"><ItemTemplate>
<%# nav.SetVars(XPath("top-level-form/@id"), XPath("top-level-form/@name"), XPath("parent-form/@id"), XPath("parent-form/@name"), XPath("form/@id"), XPath("form/@name"), XPath("form/@url"), XPath("@type"), XPath("keyword"), "") %>
<%# attrs.SetPageType(XPath("@type")) %><%# attrs.SetCategory(XPath("form/@id"), XPath("form/@name")) %><%# attrs.FindBy(XPath("attributes/attribute/@name")) %>
<asp:Repeater runat="server" DataSource='<%# XPathSelect("breadcrumbs/breadcrumb") %>'><ItemTemplate><%# nav.CreateNavStringFromBreadCrumbs(XPath("@type"), XPath("@search-phrase"), XPath("@result-phrase"), XPath("@url-value"), XPath("@display-value")) %><%# attrs.Add(XPath("@type"), XPath("@search-phrase"), XPath("@url-value")) %></ItemTemplate></asp:Repeater>
<table width="100%"><tr><td valign="top" width="200" style="display:<%# If(attrs.ListVisible, "table-cell", "none") %>">
<asp:Repeater runat="server" DataSource='<%# XPathSelect("attributes/attribute[value]") %>'><ItemTemplate>
<p class="attribute"><b><%# XPath("@name") %></b><%# attrs.AddTip(XPath("@name")) %><br />
<asp:Repeater runat="server" DataSource='<%# XPathSelect("value") %>'><ItemTemplate><a href="<%# attrs.CreateUrl(XPath("@url"), XPath("@id")) %>"><%# XPath("@name") %></a> (<%# XPath("@count") %>)<br />
</ItemTemplate></asp:Repeater></p>
</ItemTemplate></asp:Repeater>
</td><td valign="top">
<uc:pagination_mini runat="server" TotalMatches='<%# XPath("total-matches") %>' />
<div><%# SetViewType(XPath("form/@id"), XPath("form/@url")) %></div>
<uc:SortLinks runat="server" SortString="1Relevance--10,2Price--1,3Name--2" DefaultSortType="10" CategoryFormID='<%# XPath("form/@id") %>' CategoryFormUrl='<%# XPath("form/@url") %>' />
<form action="compare<%# Constans.Ext %>" method="get">
<asp:Repeater runat="server" Visible='<%# ViewType = "list" %>' DataSource='<%# XPathSelect("products/product") %>'><HeaderTemplate><table class="list"></HeaderTemplate><ItemTemplate>
<tr><td><input type="checkbox" name="pid-<%# XPath("@id") %>" /></td><td><img src="<%# XPath("@image") %>" alt="" width="60" /></td>
<td><a class="product" href="<%# New scFunctions().CreateLinkFromURL1(XPath("@url")) %>"><%# HttpUtility.HtmlEncode(XPath("@title")) %></a><br /><%# XPath("description") %><br /><%# New HelpFunctions().ShowProductRatingImage(XPath("@rating"), XPath("@rating"), XPath("@title")) %></td>
<td><b><%# New HelpFunctions().ShowPrices(XPath("@min-price"), XPath("@max-price")) %></b><br /><%# New HelpFunctions().StoreOffers(XPath("@store-count"), "") %></td></tr>
</ItemTemplate><FooterTemplate></table></FooterTemplate></asp:Repeater>
<asp:Repeater runat="server" Visible='<%# ViewType = "grid" %>' DataSource='<%# XPathSelect("products/product") %>'><ItemTemplate>
<div class="grid" style="display:inline-block;width:30%;vertical-align:top;margin:4px"><img src="<%# XPath("@image") %>" alt="" width="100" /><br />
<input type="checkbox" name="pid-<%# XPath("@id") %>" /><a class="product" href="<%# New scFunctions().CreateLinkFromURL1(XPath("@url")) %>"><%# HttpUtility.HtmlEncode(XPath("@title")) %></a><br />
<b><%# New HelpFunctions().ShowPrices(XPath("@min-price"), XPath("@max-price")) %></b> <%# New HelpFunctions().StoreOffers(XPath("@store-count"), "") %><br /><%# New HelpFunctions().ShowProductRatingImage(XPath("@rating"), XPath("@rating"), XPath("@title"), 1) %></div>
</ItemTemplate></asp:Repeater>
<asp:Repeater runat="server" Visible='<%# ViewType = "text" %>' DataSource='<%# XPathSelect("products/product") %>'><ItemTemplate>
<div class="text"><input type="checkbox" name="pid-<%# XPath("@id") %>" /><a class="product" href="<%# New scFunctions().CreateLinkFromURL1(XPath("@url")) %>"><%# HttpUtility.HtmlEncode(XPath("@title")) %></a> - <%# New HelpFunctions().ShowPrices(XPath("@min-price"), XPath("@max-price")) %>, <%# New HelpFunctions().StoreOffers(XPath("@store-count"), "") %></div>
</ItemTemplate></asp:Repeater>
<input type="submit" value="Compare checked products" />
</form>
<uc:pagination runat="server" NextWord="See next " NextArrow=" &raquo;" CategoryFormID='<%# XPath("form/@id") %>' CategoryFormUrl='<%# XPath("form/@url") %>' TotalMatches='<%# XPath("total-matches") %>' />
</td></tr></table>
</ItemTemplate></asp:Repeater>
