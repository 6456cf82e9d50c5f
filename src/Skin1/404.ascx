<%@ Control Language="VB" Inherits="System.Web.UI.UserControl" %>
<h1>Page not found</h1>
<p>We could not find the page you asked for. <a href="default.aspx">Browse all categories</a>.</p>
