<%@ Page AutoEventWireup="false" Inherits="SSLDemo_VB.SSLDemo.WebFormSmtp" %>
<html>
<head><title>Send mail over SSL</title></head>
<body>
<form runat="server">
License key: <asp:TextBox ID="TextBox_LicenseKey" runat="server" /><br>
SMTP server: <asp:TextBox ID="TextBox_ServerName" runat="server" />
Port: <asp:TextBox ID="TextBox_PortNumber" runat="server" />
<asp:CheckBox ID="CheckBox_TLS" runat="server" Text="TLS Over Regular Port" /><br>
<asp:CheckBox ID="CheckBox_UseAuthentication" runat="server" AutoPostBack="true" Text="Use authentication" /><br>
User: <asp:TextBox ID="TextBox_User" runat="server" />
Password: <asp:TextBox ID="TextBox_Password" runat="server" TextMode="Password" /><br>
<asp:CheckBox ID="CheckBox_ShowServerCert" runat="server" Text="Show server certificate" /><br>
From: <asp:TextBox ID="TextBox_From" runat="server" /><br>
To: <asp:TextBox ID="TextBox_To" runat="server" /><br>
Subject: <asp:TextBox ID="TextBox_Subject" runat="server" /><br>
<asp:TextBox ID="TextBox_Body" runat="server" TextMode="MultiLine" /><br>
<asp:Button ID="Button_Send" runat="server" Text="Send" />
</form>
</body>
</html>
