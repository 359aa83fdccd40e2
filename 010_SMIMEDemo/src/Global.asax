<%@ Application Inherits="SMIMEDemo.Global" %>
