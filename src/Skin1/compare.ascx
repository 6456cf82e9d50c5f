<%@ Control Language="VB" Inherits="OblaRex.compare_Page" %>
