<%@ Application Inherits="TfsDemo.Global" %>
