<%@ Page Language="VB" Inherits="System.Web.Mvc.ViewPage" %>
<!DOCTYPE html>
<html>
<head><title>Related patients</title></head>
<body>
<h1>Related patients</h1>
<p>Qval: <%: ViewData("Qval") %></p>
<p>Qdata: <%: ViewData("Qdata") %></p>
</body>
</html>
