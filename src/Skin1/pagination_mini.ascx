<%@ Control Language="VB" Inherits="OblaRex.pagination_mini" %>
<div>Results <b><%= BeginNum %></b> - <b><%= EndNum %></b> of <b><%= TotalMatches %></b></div>
