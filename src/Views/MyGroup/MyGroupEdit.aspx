<%@ Page Language="VB" Inherits="System.Web.Mvc.ViewPage" %>
<!DOCTYPE html>
<html>
<head><title>My group edit</title></head>
<body>
<h1>My group edit</h1>
<p>Qval: <%: ViewData("Qval") %></p>
<p>Qdata: <%: ViewData("Qdata") %></p>
<p>MobileMode: <%: ViewData("MobileMode") %></p>
</body>
</html>
