Imports MailBee

Public Class Common

    Private Sub New()

    End Sub

    ''' <summary>
    ''' Builds an HTML fragment that names the server certificate's subject, issuer and expiry, then
    ''' reports whether validation passed; a MailBeeException becomes a red error message instead of
    ''' propagating.
    ''' </summary>
    Public Shared Function DisplayServerCertInfo(ByVal server As System.Web.HttpServerUtility, ByVal licenseKey As String, ByVal certs As MailBee.Security.ClientServerCertificates) As String
        Try
            ' The license key is applied to the static Powerup holder before any certificate call,
            ' because validation goes through the library's Security classes.
            Security.Powerup.LicenseKey = licenseKey

            Dim certValidInfo As String = "Server certificate issued to """ _
                & server.HtmlEncode(certs.Server.IssuedTo) & """ by """ _
                & server.HtmlEncode(certs.Server.IssuedBy) & """ and expires at " & certs.Server.ValidToDate.ToString() & "."

            ' Validate returns a bit set of problems, where zero means no problem was found.
            Dim flags As Security.CertificateValidationFlags = certs.Server.Validate()

            If flags = 0 Then
                Return certValidInfo & "<br>Server certificate is valid."
            Else
                Dim s As String = String.Empty

                Dim i As Integer = 1
                ' Tests one bit at a time from the lowest upward, appends each set bit's name and
                ' clears it, so the loop ends once no bits remain; with flags 5, i=1 adds one name
                ' and leaves 4, i=2 adds nothing, and i=4 adds the second name and leaves 0.
                While CInt(flags) > 0
                    Dim flagValue As Security.CertificateValidationFlags = CType(CInt(flags) And i, Security.CertificateValidationFlags)
                    If flagValue <> 0 Then
                        If s.Length > 0 Then
                            s &= ", "
                        End If

                        s &= flagValue.ToString()

                        flags = CType(CInt(flags) And Not i, Security.CertificateValidationFlags)
                    End If

                    i <<= 1
                End While

                Return certValidInfo & "<br><font color=""red"">Server certificate is invalid because: " & s & ".</font>"
            End If

        Catch ex As MailBeeException
            Return "<font color=""red"">" & ex.Message & "</font>"
        End Try
    End Function

End Class
