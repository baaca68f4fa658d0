<%@ Page Language="VB" Inherits="System.Web.Mvc.ViewPage" %>
<!DOCTYPE html>
<html>
<head><title>Message settings</title></head>
<body>
<h1>Message settings</h1>
<p>Qval: <%: ViewData("Qval") %></p>
<p>Qdata: <%: ViewData("Qdata") %></p>
<p>expirationDate: <%: ViewData("expirationDate") %></p>
</body>
</html>
