Public Class _default
    Inherits System.Web.UI.Page

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub

#Region " Web Form Designer Generated Code "

    Protected Overrides Sub OnInit(ByVal e As System.EventArgs)
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
        MyBase.OnInit(e)
    End Sub

    'This call is required by the Web Form Designer.
    Private Sub InitializeComponent()
        AddHandler Me.Load, AddressOf Page_Load
    End Sub

#End Region

End Class
