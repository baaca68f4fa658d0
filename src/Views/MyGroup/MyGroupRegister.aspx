<%@ Page Language="VB" Inherits="System.Web.Mvc.ViewPage" %>
<!DOCTYPE html>
<html>
<head><title>My group registration</title></head>
<body>
<h1>My group registration</h1>
</body>
</html>
