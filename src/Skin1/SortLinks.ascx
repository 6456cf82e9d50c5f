<%@ Control Language="VB" Inherits="OblaRex.SortLinks" %>
<div>Sort by: <%= SortString %></div>
