<%@ Control Language="VB" Inherits="OblaRex.DefaultTopProducts" %>
<div style="display:<%= Disp %>;float:right;width:30%;border:1px solid <%= Constans.DarkColor %>;padding:6px">
<h3>Top products</h3>
<% SetXmlDataSource1() %>
<asp:XmlDataSource ID="XmlDataSource1" runat="server" XPath="dsp/result/products/product" />
<asp:Repeater ID="MyRepeater" runat="server" DataSourceID="XmlDataSource1"><ItemTemplate><%# AddToCompare(XPath("@id")) %>
<p><a href="p~p-<%# XPath("@id") & Constans.Ext %>"><%# HttpUtility.HtmlEncode(XPath("@title")) %></a><br /><%# New HelpFunctions().ShowPrices(XPath("@min-price"), XPath("@max-price")) %></p>
</ItemTemplate></asp:Repeater>
<a href="x~pi<%= CompareIDs & Constans.Ext %>">compare these products</a>
</div>
