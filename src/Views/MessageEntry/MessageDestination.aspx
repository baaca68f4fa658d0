<%@ Page Language="VB" Inherits="System.Web.Mvc.ViewPage" %>
<!DOCTYPE html>
<html>
<head><title>Message destination</title></head>
<body>
<h1>Message destination</h1>
<p>Qval: <%: ViewData("Qval") %></p>
<p>Qdata: <%: ViewData("Qdata") %></p>
</body>
</html>
