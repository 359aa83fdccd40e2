Option Strict On
Option Explicit On


Partial Public Class WebFormSmtp
    Protected TextBox_LicenseKey As System.Web.UI.WebControls.TextBox
    Protected TextBox_ServerName As System.Web.UI.WebControls.TextBox
    Protected TextBox_User As System.Web.UI.WebControls.TextBox
    Protected TextBox_Password As System.Web.UI.WebControls.TextBox
    Protected TextBox_From As System.Web.UI.WebControls.TextBox
    Protected TextBox_To As System.Web.UI.WebControls.TextBox
    Protected TextBox_Subject As System.Web.UI.WebControls.TextBox
    Protected TextBox_Body As System.Web.UI.WebControls.TextBox
    Protected Button_Send As System.Web.UI.WebControls.Button
    Protected CheckBox_UseAuthentication As System.Web.UI.WebControls.CheckBox
    Protected Label_Output As System.Web.UI.WebControls.Label
    Protected CheckBox_TLS As System.Web.UI.WebControls.CheckBox
    Protected CheckBox_ShowServerCert As System.Web.UI.WebControls.CheckBox
    Protected Label_CertDetails As System.Web.UI.WebControls.Label
    Protected Label_CertValidValue As System.Web.UI.WebControls.Label
    Protected Label_CertValidCaption As System.Web.UI.WebControls.Label
    Protected Label_CertIssuedByCaption As System.Web.UI.WebControls.Label
    Protected Label_CertIssuedByValue As System.Web.UI.WebControls.Label
    Protected Label_CertIssuedToCaption As System.Web.UI.WebControls.Label
    Protected Label_CertIssuedToValue As System.Web.UI.WebControls.Label
    Protected Label_CertExpiresCaption As System.Web.UI.WebControls.Label
    Protected Label_CertExpiresValue As System.Web.UI.WebControls.Label
    Protected TextBox_PortNumber As System.Web.UI.WebControls.TextBox
End Class
