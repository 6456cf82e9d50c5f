<%@ Control Language="VB" Inherits="OblaRex.directory_Page" %>
<%@ Register TagPrefix="uc" TagName="LogoSearchBox" Src="LogoSearchBox.ascx" %>
<%@ Register TagPrefix="uc" TagName="NavString" Src="NavString.ascx" %>
<uc:LogoSearchBox runat="server" />
<% SetXmlDataSource1() %>
<uc:NavString ID="nav" runat="server" />
<asp:XmlDataSource ID="XmlDataSource1" runat="server" XPath="dsp/result" />
<asp:Repeater ID="MyRepeater" runat="server" DataSourceID="XmlDataSource1"><ItemTemplate>
<%# nav.SetVars(XPath("top-level-form/@id"), XPath("top-level-form/@name"), XPath("parent-form/@id"), XPath("parent-form/@name"), XPath("form/@id"), XPath("form/@name"), XPath("form/@url"), XPath("@type"), "", "") %>
<h1><%# XPath("form/@name") %></h1>
<ul>
<asp:Repeater runat="server" DataSource='<%# XPathSelect("taxonomy/form/taxonomy/form") %>'><ItemTemplate><li><a href="<%# CreateUrl(XPath("@id"), XPath("@url")) %>"><%# XPath("@name") %></a></li>
</ItemTemplate></asp:Repeater>
</ul>
</ItemTemplate></asp:Repeater>
