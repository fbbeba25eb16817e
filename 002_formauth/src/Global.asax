<%@ Application Inherits="formauth.Global" %>
