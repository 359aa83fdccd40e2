Imports System.Web

' Registered only in a test copy of a web app's Web.config: lifts the licence check inside that app.
Public Class LicenceLift
    Implements IHttpModule

    Public Sub Init(context As HttpApplication) Implements IHttpModule.Init
        MailBee.License.LiftedForTests = True
    End Sub

    Public Sub Dispose() Implements IHttpModule.Dispose
    End Sub
End Class
