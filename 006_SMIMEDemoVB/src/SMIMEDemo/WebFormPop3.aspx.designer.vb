Option Strict On
Option Explicit On

Namespace SMIMEDemo
Partial Public Class WebFormPop3
	
	'''<summary>
	'''TextBox_LicenseKey control.
	'''</summary>
	'''<remarks>
	'''Auto-generated field.
	'''To modify move field declaration from designer file to code-behind file.
	'''</remarks>
	Protected WithEvents TextBox_LicenseKey As Global.System.Web.UI.WebControls.TextBox
	
	'''<summary>
	'''TextBox_ServerName control.
	'''</summary>
	'''<remarks>
	'''Auto-generated field.
	'''To modify move field declaration from designer file to code-behind file.
	'''</remarks>
	Protected WithEvents TextBox_ServerName As Global.System.Web.UI.WebControls.TextBox
	
	'''<summary>
	'''TextBox_AccountName control.
	'''</summary>
	'''<remarks>
	'''Auto-generated field.
	'''To modify move field declaration from designer file to code-behind file.
	'''</remarks>
	Protected WithEvents TextBox_AccountName As Global.System.Web.UI.WebControls.TextBox
	
	'''<summary>
	'''TextBox_AccountPassword control.
	'''</summary>
	'''<remarks>
	'''Auto-generated field.
	'''To modify move field declaration from designer file to code-behind file.
	'''</remarks>
	Protected WithEvents TextBox_AccountPassword As Global.System.Web.UI.WebControls.TextBox
	
	'''<summary>
	'''TextBox_PrivateCertStoreLocation control.
	'''</summary>
	'''<remarks>
	'''Auto-generated field.
	'''To modify move field declaration from designer file to code-behind file.
	'''</remarks>
	Protected WithEvents TextBox_PrivateCertStoreLocation As Global.System.Web.UI.WebControls.TextBox
	
	'''<summary>
	'''DropDownList_PrivateCertStoreType control.
	'''</summary>
	'''<remarks>
	'''Auto-generated field.
	'''To modify move field declaration from designer file to code-behind file.
	'''</remarks>
	Protected WithEvents DropDownList_PrivateCertStoreType As Global.System.Web.UI.WebControls.DropDownList
	
	'''<summary>
	'''TextBox_PfxPassword control.
	'''</summary>
	'''<remarks>
	'''Auto-generated field.
	'''To modify move field declaration from designer file to code-behind file.
	'''</remarks>
	Protected WithEvents TextBox_PfxPassword As Global.System.Web.UI.WebControls.TextBox
	
	'''<summary>
	'''TextBox_CAStoreFilePath control.
	'''</summary>
	'''<remarks>
	'''Auto-generated field.
	'''To modify move field declaration from designer file to code-behind file.
	'''</remarks>
	Protected WithEvents TextBox_CAStoreFilePath As Global.System.Web.UI.WebControls.TextBox
	
	'''<summary>
	'''Button_GetLastEmail control.
	'''</summary>
	'''<remarks>
	'''Auto-generated field.
	'''To modify move field declaration from designer file to code-behind file.
	'''</remarks>
	Protected WithEvents Button_GetLastEmail As Global.System.Web.UI.WebControls.Button
End Class
End Namespace
