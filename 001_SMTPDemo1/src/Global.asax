<%@ Application Inherits="SMTPDemo1.Global1" %>
