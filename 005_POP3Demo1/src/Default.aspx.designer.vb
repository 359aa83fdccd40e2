Option Strict Off
Option Explicit On

Partial Public Class MainPage

    '''<summary>
    '''TextBox_AccountPassword control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents TextBox_AccountPassword As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''TextBox_AccountName control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents TextBox_AccountName As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''TextBox_ServerName control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents TextBox_ServerName As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''TextBox_LicenseKey control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents TextBox_LicenseKey As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''Button_DownloadMail control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Button_DownloadMail As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''CheckBox_TrySecureAuth control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents CheckBox_TrySecureAuth As Global.System.Web.UI.WebControls.CheckBox
End Class
