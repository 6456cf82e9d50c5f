<%@ Control Language="VB" Inherits="OblaRex.buy_Page" %>
