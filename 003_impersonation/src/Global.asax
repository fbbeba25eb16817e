<%@ Application Inherits="impersonation.Global" %>
