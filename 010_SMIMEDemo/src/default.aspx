<%@ Page AutoEventWireup="false" Inherits="SMIMEDemo._default" %>
<html>
<head><title>S/MIME Demo</title></head>
<body>
<form runat="server">
<asp:HyperLink ID="HyperLink1" runat="server" NavigateUrl="WebFormSmtp.aspx">Send signed and encrypted mail (SMTP)</asp:HyperLink><br>
<asp:HyperLink ID="HyperLink2" runat="server" NavigateUrl="WebFormPop3.aspx">Read signed and encrypted mail (POP3)</asp:HyperLink><br>
<asp:HyperLink ID="Hyperlink3" runat="server" NavigateUrl="WebFormImap.aspx">Read signed and encrypted mail (IMAP)</asp:HyperLink>
</form>
</body>
</html>
