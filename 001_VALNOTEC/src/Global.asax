<%@ Application Inherits="VALNOTEC.Global" %>
