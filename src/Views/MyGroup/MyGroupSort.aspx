<%@ Page Language="VB" Inherits="System.Web.Mvc.ViewPage" %>
<!DOCTYPE html>
<html>
<head><title>My group order</title></head>
<body>
<h1>My group order</h1>
</body>
</html>
