<%@ WebService Class="WebServiceInterface.Products" %>
