<%@ Control Language="VB" Inherits="OblaRex.search_Page" %>
