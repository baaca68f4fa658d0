<%@ Page Language="VB" Inherits="System.Web.Mvc.ViewPage" %>
<!DOCTYPE html>
<html>
<head><title>Message entry (mobile)</title></head>
<body>
<h1>Message entry (mobile)</h1>
</body>
</html>
