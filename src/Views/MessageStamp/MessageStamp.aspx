<%@ Page Language="VB" Inherits="System.Web.Mvc.ViewPage" %>
<!DOCTYPE html>
<html>
<head><title>Message stamp</title></head>
<body>
<h1>Message stamp</h1>
<p>Qval: <%: ViewData("Qval") %></p>
<p>Qdata: <%: ViewData("Qdata") %></p>
<p>MobileMode: <%: ViewData("MobileMode") %></p>
</body>
</html>
