<%@ Page AutoEventWireup="false" Inherits="SMIMEDemo.WebFormImap" %>
<html>
<head><title>Read signed and encrypted mail (IMAP)</title></head>
<body>
<form ID="Form1" runat="server">
License key: <asp:TextBox ID="TextBox_LicenseKey" runat="server" /><br>
IMAP server: <asp:TextBox ID="TextBox_ServerName" runat="server" />
Account: <asp:TextBox ID="TextBox_AccountName" runat="server" />
Password: <asp:TextBox ID="TextBox_AccountPassword" runat="server" TextMode="Password" /><br>
Decrypt with
<asp:DropDownList ID="DropDownList_PrivateCertStoreType" runat="server">
<asp:ListItem Value="system">System store</asp:ListItem>
<asp:ListItem Value="pfx">PFX file</asp:ListItem>
</asp:DropDownList>
<asp:TextBox ID="TextBox_PrivateCertStoreLocation" runat="server" />
PFX password: <asp:TextBox ID="TextBox_PfxPassword" runat="server" TextMode="Password" /><br>
CA certificate file: <asp:TextBox ID="TextBox_CAStoreFilePath" runat="server" /><br>
<asp:Button ID="Button_GetLastEmail" runat="server" Text="Show newest message" />
</form>
</body>
</html>
