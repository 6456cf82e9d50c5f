<%@ Control Language="VB" Inherits="OblaRex.NavString" %>
<div style="margin:8px 0;font-weight:bold"><%= GetCategoryNavigation() %></div>
