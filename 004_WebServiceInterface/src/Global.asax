<%@ Application Inherits="WebServiceInterface.Global" %>
