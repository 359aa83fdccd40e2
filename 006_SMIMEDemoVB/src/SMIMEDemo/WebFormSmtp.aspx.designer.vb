Option Strict On
Option Explicit On

Namespace SMIMEDemo
Partial Public Class WebFormSmtp
	
	'''<summary>
	'''TextBox_LicenseKey control.
	'''</summary>
	'''<remarks>
	'''Auto-generated field.
	'''To modify move field declaration from designer file to code-behind file.
	'''</remarks>
	Protected TextBox_LicenseKey As Global.System.Web.UI.WebControls.TextBox
	
	'''<summary>
	'''TextBox_ServerName control.
	'''</summary>
	'''<remarks>
	'''Auto-generated field.
	'''To modify move field declaration from designer file to code-behind file.
	'''</remarks>
	Protected TextBox_ServerName As Global.System.Web.UI.WebControls.TextBox
	
	'''<summary>
	'''CheckBox_UseAuthentication control.
	'''</summary>
	'''<remarks>
	'''Auto-generated field.
	'''To modify move field declaration from designer file to code-behind file.
	'''</remarks>
	Protected CheckBox_UseAuthentication As Global.System.Web.UI.WebControls.CheckBox
	
	'''<summary>
	'''TextBox_User control.
	'''</summary>
	'''<remarks>
	'''Auto-generated field.
	'''To modify move field declaration from designer file to code-behind file.
	'''</remarks>
	Protected TextBox_User As Global.System.Web.UI.WebControls.TextBox
	
	'''<summary>
	'''TextBox_Password control.
	'''</summary>
	'''<remarks>
	'''Auto-generated field.
	'''To modify move field declaration from designer file to code-behind file.
	'''</remarks>
	Protected TextBox_Password As Global.System.Web.UI.WebControls.TextBox
	
	'''<summary>
	'''CheckBox_Sign control.
	'''</summary>
	'''<remarks>
	'''Auto-generated field.
	'''To modify move field declaration from designer file to code-behind file.
	'''</remarks>
	Protected CheckBox_Sign As Global.System.Web.UI.WebControls.CheckBox
	
	'''<summary>
	'''TextBox_From control.
	'''</summary>
	'''<remarks>
	'''Auto-generated field.
	'''To modify move field declaration from designer file to code-behind file.
	'''</remarks>
	Protected TextBox_From As Global.System.Web.UI.WebControls.TextBox
	
	'''<summary>
	'''TextBox_To control.
	'''</summary>
	'''<remarks>
	'''Auto-generated field.
	'''To modify move field declaration from designer file to code-behind file.
	'''</remarks>
	Protected TextBox_To As Global.System.Web.UI.WebControls.TextBox
	
	'''<summary>
	'''TextBox_Subject control.
	'''</summary>
	'''<remarks>
	'''Auto-generated field.
	'''To modify move field declaration from designer file to code-behind file.
	'''</remarks>
	Protected TextBox_Subject As Global.System.Web.UI.WebControls.TextBox
	
	'''<summary>
	'''TextBox_Body control.
	'''</summary>
	'''<remarks>
	'''Auto-generated field.
	'''To modify move field declaration from designer file to code-behind file.
	'''</remarks>
	Protected TextBox_Body As Global.System.Web.UI.WebControls.TextBox
	
	'''<summary>
	'''TextBox_PrivatePfxPassword control.
	'''</summary>
	'''<remarks>
	'''Auto-generated field.
	'''To modify move field declaration from designer file to code-behind file.
	'''</remarks>
	Protected TextBox_PrivatePfxPassword As Global.System.Web.UI.WebControls.TextBox
	
	'''<summary>
	'''TextBox_PublicPfxPassword control.
	'''</summary>
	'''<remarks>
	'''Auto-generated field.
	'''To modify move field declaration from designer file to code-behind file.
	'''</remarks>
	Protected TextBox_PublicPfxPassword As Global.System.Web.UI.WebControls.TextBox
	
	'''<summary>
	'''Button_SendEmail control.
	'''</summary>
	'''<remarks>
	'''Auto-generated field.
	'''To modify move field declaration from designer file to code-behind file.
	'''</remarks>
	Protected Button_SendEmail As Global.System.Web.UI.WebControls.Button
	
	'''<summary>
	'''DropDownList_PublicFileType control.
	'''</summary>
	'''<remarks>
	'''Auto-generated field.
	'''To modify move field declaration from designer file to code-behind file.
	'''</remarks>
	Protected DropDownList_PublicFileType As Global.System.Web.UI.WebControls.DropDownList
	
	'''<summary>
	'''TextBox_PublicFilename control.
	'''</summary>
	'''<remarks>
	'''Auto-generated field.
	'''To modify move field declaration from designer file to code-behind file.
	'''</remarks>
	Protected TextBox_PublicFilename As Global.System.Web.UI.WebControls.TextBox
	
	'''<summary>
	'''TextBox_PrivateFilename control.
	'''</summary>
	'''<remarks>
	'''Auto-generated field.
	'''To modify move field declaration from designer file to code-behind file.
	'''</remarks>
	Protected TextBox_PrivateFilename As Global.System.Web.UI.WebControls.TextBox
	
	'''<summary>
	'''CheckBox_Encrypt control.
	'''</summary>
	'''<remarks>
	'''Auto-generated field.
	'''To modify move field declaration from designer file to code-behind file.
	'''</remarks>
	Protected CheckBox_Encrypt As Global.System.Web.UI.WebControls.CheckBox
End Class
End Namespace
