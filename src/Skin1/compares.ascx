<%@ Control Language="VB" Inherits="OblaRex.compares_Page" %>
<%@ Register TagPrefix="uc" TagName="LogoSearchBox" Src="LogoSearchBox.ascx" %>
<%@ Register TagPrefix="uc" TagName="NavString" Src="NavString.ascx" %>
<uc:LogoSearchBox runat="server" />
<% SetXmlDataSource1() %>
<uc:NavString ID="nav" runat="server" />
<h1>Compare <%= NumberOfProducts %> products</h1>
<asp:XmlDataSource ID="XmlDataSource1" runat="server" XPath="dsp/result" />
<asp:Repeater ID="MyRepeater" runat="server" DataSourceID="XmlDataSource1"><ItemTemplate>
<%# nav.SetVars(XPath("top-level-form/@id"), XPath("top-level-form/@name"), XPath("parent-form/@id"), XPath("parent-form/@name"), XPath("form/@id"), XPath("form/@name"), XPath("form/@url"), XPath("@type"), "", "") %>
<table class="compare" border="1" cellpadding="4">
<tr><td></td><asp:Repeater runat="server" DataSource='<%# XPathSelect("products/product") %>'><ItemTemplate><td valign="top"><img src="<%# XPath("@image") %>" alt="" width="80" /><br /><a href="p~p-<%# XPath("@id") & Constans.Ext %>"><%# HttpUtility.HtmlEncode(XPath("@title")) %></a><br /><b><%# New HelpFunctions().ShowPrices(XPath("@min-price"), XPath("@max-price")) %></b></td></ItemTemplate></asp:Repeater></tr>
<asp:Repeater runat="server" DataSource='<%# XPathSelect("products/product/specs/spec[not(@name = preceding::spec/@name)]") %>'><ItemTemplate>
<tr><th align="left"><%# XPath("@name") %></th><asp:Repeater runat="server" DataSource='<%# XPathSelect("/dsp/result/products/product") %>'><ItemTemplate><td><%# XPath("specs/spec[@name=""" & XPathBinder.Eval(CType(Container.NamingContainer.NamingContainer, RepeaterItem).DataItem, "@name") & """]/@value") %></td></ItemTemplate></asp:Repeater></tr>
</ItemTemplate></asp:Repeater>
</table>
</ItemTemplate></asp:Repeater>
