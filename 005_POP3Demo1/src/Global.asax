<%@ Application Inherits="POP3Demo1.Global1" %>
