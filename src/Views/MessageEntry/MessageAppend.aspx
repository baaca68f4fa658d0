<%@ Page Language="VB" Inherits="System.Web.Mvc.ViewPage" %>
<!DOCTYPE html>
<html>
<head><title>Message attachment</title></head>
<body>
<h1>Message attachment</h1>
<p>Qval: <%: ViewData("Qval") %></p>
<p>Qdata: <%: ViewData("Qdata") %></p>
</body>
</html>
