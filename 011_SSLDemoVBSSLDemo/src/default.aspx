<%@ Page AutoEventWireup="false" Inherits="SSLDemo_VB.SSLDemo._default" %>
<html>
<head><title>SSL Demo</title></head>
<body>
<form runat="server">
<asp:HyperLink ID="HyperLink1" runat="server" NavigateUrl="WebFormSMTP.aspx">Send mail over SSL (SMTP)</asp:HyperLink><br>
<asp:HyperLink ID="HyperLink2" runat="server" NavigateUrl="WebFormPop3.aspx">Receive mail over SSL (POP3)</asp:HyperLink><br>
<asp:HyperLink ID="Hyperlink3" runat="server" NavigateUrl="WebFormImap.aspx">Receive mail over SSL (IMAP)</asp:HyperLink>
</form>
</body>
</html>
