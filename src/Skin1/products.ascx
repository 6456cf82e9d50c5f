<%@ Control Language="VB" Inherits="OblaRex.products_Page" %>
