<%@ Page AutoEventWireup="false" Inherits="POP3Demo1.MainPage" %>
<html>
<body>
<form runat="server">
  Server: <asp:TextBox ID="TextBox_ServerName" runat="server" /><br>
  Account: <asp:TextBox ID="TextBox_AccountName" runat="server" /><br>
  Password: <asp:TextBox ID="TextBox_AccountPassword" runat="server" TextMode="Password" /><br>
  <asp:CheckBox ID="CheckBox_TrySecureAuth" runat="server" Text="Try secure authentication" /><br>
  License key: <asp:TextBox ID="TextBox_LicenseKey" runat="server" /><br>
  <asp:Button ID="Button_DownloadMail" runat="server" Text="Download last message" />
</form>
</body>
</html>
