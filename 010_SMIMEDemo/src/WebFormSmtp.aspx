<%@ Page AutoEventWireup="false" Inherits="SMIMEDemo.WebFormSmtp" %>
<html>
<head><title>Send signed and encrypted mail</title></head>
<body>
<form runat="server">
License key: <asp:TextBox ID="TextBox_LicenseKey" runat="server" /><br>
SMTP server: <asp:TextBox ID="TextBox_ServerName" runat="server" />
<asp:CheckBox ID="CheckBox_UseAuthentication" runat="server" Text="Use authentication" />
User: <asp:TextBox ID="TextBox_User" runat="server" />
Password: <asp:TextBox ID="TextBox_Password" runat="server" TextMode="Password" /><br>
From: <asp:TextBox ID="TextBox_From" runat="server" /><br>
To: <asp:TextBox ID="TextBox_To" runat="server" /><br>
Subject: <asp:TextBox ID="TextBox_Subject" runat="server" /><br>
<asp:TextBox ID="TextBox_Body" runat="server" TextMode="MultiLine" /><br>
<asp:CheckBox ID="CheckBox_Sign" runat="server" Text="Sign with the sender's PFX file" />
<asp:TextBox ID="TextBox_PrivateFilename" runat="server" />
PFX password: <asp:TextBox ID="TextBox_PrivatePfxPassword" runat="server" TextMode="Password" /><br>
<asp:CheckBox ID="CheckBox_Encrypt" runat="server" Text="Encrypt with the recipients' certificates in" />
<asp:DropDownList ID="DropDownList_PublicFileType" runat="server">
<asp:ListItem Value="file">Certificate file</asp:ListItem>
<asp:ListItem Value="pfx">PFX file</asp:ListItem>
</asp:DropDownList>
<asp:TextBox ID="TextBox_PublicFilename" runat="server" />
PFX password: <asp:TextBox ID="TextBox_PublicPfxPassword" runat="server" TextMode="Password" /><br>
<asp:Button ID="Button_SendEmail" runat="server" Text="Send" />
</form>
</body>
</html>
