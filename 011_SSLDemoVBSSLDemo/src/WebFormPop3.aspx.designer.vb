Option Strict On
Option Explicit On


Partial Public Class WebFormPop3
    Protected Button_DownloadMail As System.Web.UI.WebControls.Button
    Protected TextBox_LicenseKey As System.Web.UI.WebControls.TextBox
    Protected TextBox_ServerName As System.Web.UI.WebControls.TextBox
    Protected TextBox_AccountName As System.Web.UI.WebControls.TextBox
    Protected TextBox_AccountPassword As System.Web.UI.WebControls.TextBox
    Protected CheckBox_TLS As System.Web.UI.WebControls.CheckBox
    Protected Checkbox_Powerup As System.Web.UI.WebControls.CheckBox
    Protected CheckBox_ShowServerCert As System.Web.UI.WebControls.CheckBox
    Protected TextBox_PortNumber As System.Web.UI.WebControls.TextBox
End Class
