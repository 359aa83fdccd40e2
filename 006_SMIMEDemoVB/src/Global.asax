<%@ Application Inherits="SMIMEDemo_VB.Global1" %>
