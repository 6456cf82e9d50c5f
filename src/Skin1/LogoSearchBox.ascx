<%@ Control Language="VB" Inherits="OblaRex.LogoSearchBox" %>
<div style="background:<%= Constans.DarkColor %>;color:#fff;padding:8px">
  <a href="default<%= Constans.Ext %>" style="color:#fff;font:bold 24px sans-serif;text-decoration:none">OblaRex</a>
  <form action="search<%= Constans.Ext %>" method="get" style="display:inline;margin-left:20px">
    <input type="text" name="q" size="30" />
    <select name="b"><option value="">All categories</option><option value="100">Electronics</option><option value="200">Home &amp; Garden</option><option value="300">Books</option></select>
    <input type="submit" value="Compare prices" />
  </form>
</div>
<% SetXmlDataSource1() %>
<div style="background:<%= Constans.LightColor %>;padding:4px">
<asp:Repeater ID="MenuBarRepeater" runat="server"><ItemTemplate><a href="<%# XPath("url") & Constans.Ext %>"><%# XPath("displayName") %></a></ItemTemplate><SeparatorTemplate> | </SeparatorTemplate></asp:Repeater>
</div>
