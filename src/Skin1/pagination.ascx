<%@ Control Language="VB" Inherits="OblaRex.pagination" %>
<div style="margin:8px 0"><%= Bar %>&nbsp;&nbsp;<%= Next20 %></div>
