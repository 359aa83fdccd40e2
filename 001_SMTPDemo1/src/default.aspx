<%@ Page AutoEventWireup="false" Inherits="SMTPDemo1._default" ValidateRequest="false" %>
<html>
<head><title>SMTP Demo 1</title></head>
<body>
<form runat="server">
<table>
<tr><td>License key:</td><td><asp:TextBox ID="TextBox_LicenseKey" runat="server" Columns="50" /></td></tr>
<tr><td>From:</td><td><asp:TextBox ID="TextBox_From" runat="server" Columns="50" /></td></tr>
<tr><td>To:</td><td><asp:TextBox ID="TextBox_To" runat="server" Columns="50" /></td></tr>
<tr><td>Subject:</td><td><asp:TextBox ID="TextBox_Subject" runat="server" Columns="50" /></td></tr>
<tr><td>Body:</td><td><asp:TextBox ID="TextBox_Body" runat="server" TextMode="MultiLine" Columns="50" Rows="8" /><br />
<asp:CheckBox ID="CheckBox_AsHtml" runat="server" Text="As HTML" /></td></tr>
<tr><td>SMTP server:</td><td><asp:TextBox ID="TextBox_ServerName" runat="server" Columns="50" /> (empty: direct send)</td></tr>
<tr><td>Authentication:</td><td>
<asp:RadioButton ID="RadioButton_NoAuth" runat="server" GroupName="Auth" AutoPostBack="true" Checked="true" Text="None" />
<asp:RadioButton ID="RadioButton_PlainTextAuth" runat="server" GroupName="Auth" AutoPostBack="true" Text="Plain text" />
<asp:RadioButton ID="RadioButton_BestAuth" runat="server" GroupName="Auth" AutoPostBack="true" Text="Best" /></td></tr>
<tr><td>User:</td><td><asp:TextBox ID="TextBox_User" runat="server" /></td></tr>
<tr><td>Password:</td><td><asp:TextBox ID="TextBox_Password" runat="server" TextMode="Password" /></td></tr>
</table>
<asp:Button ID="Button_Send" runat="server" Text="Send" />
<p><asp:Label ID="Label_Output" runat="server" /></p>
</form>
</body>
</html>
