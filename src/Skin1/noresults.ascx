<%@ Control Language="VB" Inherits="OblaRex.noresults_Page" %>
<%@ Register TagPrefix="uc" TagName="LogoSearchBox" Src="LogoSearchBox.ascx" %>
<uc:LogoSearchBox runat="server" />
<% SetXmlDataSource1() %>
<asp:XmlDataSource ID="XmlDataSource1" runat="server" XPath="dsp/result" />
<asp:Repeater ID="MyRepeater" runat="server" DataSourceID="XmlDataSource1"><ItemTemplate>
<h2>No results</h2>
<p>Nothing matched <b><%# XPath("keyword") %></b>. Check the spelling, or <a href="default<%# Constans.Ext %>">browse the categories</a>.</p>
</ItemTemplate></asp:Repeater>
