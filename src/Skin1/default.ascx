<%@ Control Language="VB" Inherits="OblaRex.default_catalog" %>
<%@ Register TagPrefix="uc" TagName="LogoSearchBox" Src="LogoSearchBox.ascx" %>
<%@ Register TagPrefix="uc" TagName="TopProducts" Src="DefaultTopProducts.ascx" %>
<html><head><title>OblaRex - compare prices</title></head>
<body style="font-family:sans-serif">
<uc:LogoSearchBox runat="server" />
<uc:TopProducts runat="server" BEFID="110" />
<h2>Shop by category</h2>
<% SetXmlDataSource1() %>
<asp:XmlDataSource ID="XmlDataSource1" runat="server" XPath="dsp/result/taxonomy/form" />
<asp:Repeater ID="MyRepeater" runat="server" DataSourceID="XmlDataSource1"><ItemTemplate>
<h3><a href="<%# CreateUrl(XPath("@id"), XPath("@url")) %>"><%# XPath("@name") %></a></h3>
<asp:Repeater runat="server" DataSource='<%# XPathSelect("taxonomy/form") %>'><ItemTemplate><a href="<%# CreateUrl(XPath("@id"), XPath("@url")) %>"><%# XPath("@name") %></a></ItemTemplate><SeparatorTemplate> &middot; </SeparatorTemplate></asp:Repeater>
</ItemTemplate></asp:Repeater>
</body></html>
