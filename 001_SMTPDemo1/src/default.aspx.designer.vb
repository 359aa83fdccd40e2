Option Strict On
Option Explicit On


Partial Public Class _default

    '''<summary>
    '''TextBox_Body control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents TextBox_Body As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''TextBox_Subject control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents TextBox_Subject As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''TextBox_To control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents TextBox_To As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''TextBox_From control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents TextBox_From As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''TextBox_Password control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents TextBox_Password As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''TextBox_User control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents TextBox_User As Global.System.Web.UI.WebControls.TextBox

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
    '''CheckBox_AsHtml control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents CheckBox_AsHtml As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''Button_Send control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Button_Send As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''Label_Output control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Label_Output As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''RadioButton_NoAuth control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents RadioButton_NoAuth As Global.System.Web.UI.WebControls.RadioButton

    '''<summary>
    '''RadioButton_PlainTextAuth control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents RadioButton_PlainTextAuth As Global.System.Web.UI.WebControls.RadioButton

    '''<summary>
    '''RadioButton_BestAuth control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents RadioButton_BestAuth As Global.System.Web.UI.WebControls.RadioButton
End Class
