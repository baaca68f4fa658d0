<%@ Application Inherits="CmMessageEntry.MvcApplication" Language="VB" %>
