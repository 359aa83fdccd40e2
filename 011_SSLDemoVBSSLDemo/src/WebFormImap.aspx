<%@ Page AutoEventWireup="false" Inherits="SSLDemo_VB.SSLDemo.WebFormImap" %>
<html>
<head><title>Receive mail over SSL (IMAP)</title></head>
<body>
<form runat="server">
License key: <asp:TextBox ID="TextBox_LicenseKey" runat="server" /><br>
IMAP server: <asp:TextBox ID="TextBox_ServerName" runat="server" />
Port: <asp:TextBox ID="TextBox_PortNumber" runat="server" />
<asp:CheckBox ID="CheckBox_TLS" runat="server" Text="TLS Over Regular Port" /><br>
Account: <asp:TextBox ID="TextBox_AccountName" runat="server" />
Password: <asp:TextBox ID="TextBox_AccountPassword" runat="server" TextMode="Password" /><br>
<asp:CheckBox ID="CheckBox_ShowServerCert" runat="server" Text="Show server certificate" /><br>
<asp:Button ID="Button_DownloadMail" runat="server" Text="Download newest message" />
</form>
</body>
</html>
