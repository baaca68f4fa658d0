<%@ Page Language="VB" Inherits="System.Web.Mvc.ViewPage" %>
<!DOCTYPE html>
<html>
<head><title>Message entry</title></head>
<body>
<h1>Message entry</h1>
<p>Qval: <%: ViewData("Qval") %></p>
<p>Qdata: <%: ViewData("Qdata") %></p>
<p>MobileMode: <%: ViewData("MobileMode") %></p>
<p>expirationDate: <%: ViewData("expirationDate") %></p>
<p>LimitStartDateDispFlg: <%: ViewData("LimitStartDateDispFlg") %></p>
</body>
</html>
