Option Strict On
Option Explicit On


Partial Public Class _default
    Protected HyperLink1 As System.Web.UI.WebControls.HyperLink
    Protected HyperLink2 As System.Web.UI.WebControls.HyperLink
    Protected Hyperlink3 As System.Web.UI.WebControls.HyperLink
End Class
