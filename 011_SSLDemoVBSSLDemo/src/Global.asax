<%@ Application Inherits="SSLDemo_VB.Global1" %>
