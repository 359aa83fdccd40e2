Partial Class FormMain
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer. 
    'Do not modify it using the code editor.
    Friend WithEvents label9 As System.Windows.Forms.Label
    Friend WithEvents panel2 As System.Windows.Forms.Panel
    Friend WithEvents textBoxAttachments As System.Windows.Forms.TextBox
    Friend WithEvents buttonLastMessage As System.Windows.Forms.Button
    Friend WithEvents panel1 As System.Windows.Forms.Panel
    Friend WithEvents textBoxFrom As System.Windows.Forms.TextBox
    Friend WithEvents label1 As System.Windows.Forms.Label
    Friend WithEvents label2 As System.Windows.Forms.Label
    Friend WithEvents label3 As System.Windows.Forms.Label
    Friend WithEvents label4 As System.Windows.Forms.Label
    Friend WithEvents textBoxTo As System.Windows.Forms.TextBox
    Friend WithEvents textBoxSubject As System.Windows.Forms.TextBox
    Friend WithEvents textBoxBody As System.Windows.Forms.TextBox
    Friend WithEvents label5 As System.Windows.Forms.Label
    Friend WithEvents label6 As System.Windows.Forms.Label
    Friend WithEvents label7 As System.Windows.Forms.Label
    Friend WithEvents textBoxLicenseKey As System.Windows.Forms.TextBox
    Friend WithEvents label8 As System.Windows.Forms.Label
    Friend WithEvents textBoxImapUserName As System.Windows.Forms.TextBox
    Friend WithEvents textBoxImapPassword As System.Windows.Forms.TextBox
    Friend WithEvents textBoxImapServer As System.Windows.Forms.TextBox
    Friend WithEvents checkBoxTrySecureAuth As System.Windows.Forms.CheckBox
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.label9 = New System.Windows.Forms.Label()
        Me.panel2 = New System.Windows.Forms.Panel()
        Me.textBoxAttachments = New System.Windows.Forms.TextBox()
        Me.buttonLastMessage = New System.Windows.Forms.Button()
        Me.textBoxImapServer = New System.Windows.Forms.TextBox()
        Me.panel1 = New System.Windows.Forms.Panel()
        Me.textBoxFrom = New System.Windows.Forms.TextBox()
        Me.label1 = New System.Windows.Forms.Label()
        Me.label2 = New System.Windows.Forms.Label()
        Me.label3 = New System.Windows.Forms.Label()
        Me.label4 = New System.Windows.Forms.Label()
        Me.textBoxTo = New System.Windows.Forms.TextBox()
        Me.textBoxSubject = New System.Windows.Forms.TextBox()
        Me.textBoxBody = New System.Windows.Forms.TextBox()
        Me.textBoxImapUserName = New System.Windows.Forms.TextBox()
        Me.textBoxImapPassword = New System.Windows.Forms.TextBox()
        Me.label5 = New System.Windows.Forms.Label()
        Me.label6 = New System.Windows.Forms.Label()
        Me.label7 = New System.Windows.Forms.Label()
        Me.textBoxLicenseKey = New System.Windows.Forms.TextBox()
        Me.label8 = New System.Windows.Forms.Label()
        Me.checkBoxTrySecureAuth = New System.Windows.Forms.CheckBox()
        Me.SuspendLayout()
        '
        'label9
        '
        Me.label9.Location = New System.Drawing.Point(8, 279)
        Me.label9.Name = "label9"
        Me.label9.Size = New System.Drawing.Size(72, 20)
        Me.label9.TabIndex = 59
        Me.label9.Text = "Attachments:"
        Me.label9.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'panel2
        '
        Me.panel2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.panel2.Location = New System.Drawing.Point(344, 152)
        Me.panel2.Name = "panel2"
        Me.panel2.Size = New System.Drawing.Size(216, 4)
        Me.panel2.TabIndex = 58
        '
        'textBoxAttachments
        '
        Me.textBoxAttachments.Location = New System.Drawing.Point(80, 279)
        Me.textBoxAttachments.Name = "textBoxAttachments"
        Me.textBoxAttachments.ReadOnly = True
        Me.textBoxAttachments.Size = New System.Drawing.Size(248, 20)
        Me.textBoxAttachments.TabIndex = 57
        Me.textBoxAttachments.TabStop = False
        Me.textBoxAttachments.Text = ""
        '
        'buttonLastMessage
        '
        Me.buttonLastMessage.Location = New System.Drawing.Point(344, 160)
        Me.buttonLastMessage.Name = "buttonLastMessage"
        Me.buttonLastMessage.Size = New System.Drawing.Size(216, 23)
        Me.buttonLastMessage.TabIndex = 47
        Me.buttonLastMessage.Text = "Display Last Message"
        '
        'textBoxImapServer
        '
        Me.textBoxImapServer.Location = New System.Drawing.Point(440, 39)
        Me.textBoxImapServer.Name = "textBoxImapServer"
        Me.textBoxImapServer.Size = New System.Drawing.Size(120, 20)
        Me.textBoxImapServer.TabIndex = 41
        Me.textBoxImapServer.Text = ""
        '
        'panel1
        '
        Me.panel1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.panel1.Location = New System.Drawing.Point(336, 7)
        Me.panel1.Name = "panel1"
        Me.panel1.Size = New System.Drawing.Size(4, 296)
        Me.panel1.TabIndex = 56
        '
        'textBoxFrom
        '
        Me.textBoxFrom.Location = New System.Drawing.Point(56, 7)
        Me.textBoxFrom.Name = "textBoxFrom"
        Me.textBoxFrom.ReadOnly = True
        Me.textBoxFrom.Size = New System.Drawing.Size(272, 20)
        Me.textBoxFrom.TabIndex = 39
        Me.textBoxFrom.TabStop = False
        Me.textBoxFrom.Text = ""
        '
        'label1
        '
        Me.label1.Location = New System.Drawing.Point(8, 7)
        Me.label1.Name = "label1"
        Me.label1.Size = New System.Drawing.Size(48, 16)
        Me.label1.TabIndex = 49
        Me.label1.Text = "From:"
        Me.label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'label2
        '
        Me.label2.Location = New System.Drawing.Point(8, 31)
        Me.label2.Name = "label2"
        Me.label2.Size = New System.Drawing.Size(48, 16)
        Me.label2.TabIndex = 48
        Me.label2.Text = "To:"
        Me.label2.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'label3
        '
        Me.label3.Location = New System.Drawing.Point(8, 55)
        Me.label3.Name = "label3"
        Me.label3.Size = New System.Drawing.Size(48, 16)
        Me.label3.TabIndex = 51
        Me.label3.Text = "Subject:"
        Me.label3.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'label4
        '
        Me.label4.Location = New System.Drawing.Point(8, 79)
        Me.label4.Name = "label4"
        Me.label4.Size = New System.Drawing.Size(48, 16)
        Me.label4.TabIndex = 54
        Me.label4.Text = "Body:"
        Me.label4.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'textBoxTo
        '
        Me.textBoxTo.Location = New System.Drawing.Point(56, 31)
        Me.textBoxTo.Name = "textBoxTo"
        Me.textBoxTo.ReadOnly = True
        Me.textBoxTo.Size = New System.Drawing.Size(272, 20)
        Me.textBoxTo.TabIndex = 42
        Me.textBoxTo.TabStop = False
        Me.textBoxTo.Text = ""
        '
        'textBoxSubject
        '
        Me.textBoxSubject.Location = New System.Drawing.Point(56, 55)
        Me.textBoxSubject.Name = "textBoxSubject"
        Me.textBoxSubject.ReadOnly = True
        Me.textBoxSubject.Size = New System.Drawing.Size(272, 20)
        Me.textBoxSubject.TabIndex = 44
        Me.textBoxSubject.TabStop = False
        Me.textBoxSubject.Text = ""
        '
        'textBoxBody
        '
        Me.textBoxBody.Location = New System.Drawing.Point(8, 103)
        Me.textBoxBody.Multiline = True
        Me.textBoxBody.Name = "textBoxBody"
        Me.textBoxBody.ReadOnly = True
        Me.textBoxBody.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.textBoxBody.Size = New System.Drawing.Size(320, 168)
        Me.textBoxBody.TabIndex = 46
        Me.textBoxBody.TabStop = False
        Me.textBoxBody.Text = ""
        '
        'textBoxImapUserName
        '
        Me.textBoxImapUserName.Location = New System.Drawing.Point(440, 71)
        Me.textBoxImapUserName.Name = "textBoxImapUserName"
        Me.textBoxImapUserName.Size = New System.Drawing.Size(120, 20)
        Me.textBoxImapUserName.TabIndex = 43
        Me.textBoxImapUserName.Text = ""
        '
        'textBoxImapPassword
        '
        Me.textBoxImapPassword.Location = New System.Drawing.Point(440, 103)
        Me.textBoxImapPassword.Name = "textBoxImapPassword"
        Me.textBoxImapPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.textBoxImapPassword.Size = New System.Drawing.Size(120, 20)
        Me.textBoxImapPassword.TabIndex = 45
        Me.textBoxImapPassword.Text = ""
        '
        'label5
        '
        Me.label5.Location = New System.Drawing.Point(344, 39)
        Me.label5.Name = "label5"
        Me.label5.Size = New System.Drawing.Size(96, 20)
        Me.label5.TabIndex = 52
        Me.label5.Text = "Imap Server"
        Me.label5.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'label6
        '
        Me.label6.Location = New System.Drawing.Point(344, 71)
        Me.label6.Name = "label6"
        Me.label6.Size = New System.Drawing.Size(96, 20)
        Me.label6.TabIndex = 53
        Me.label6.Text = "Imap UserName"
        Me.label6.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'label7
        '
        Me.label7.Location = New System.Drawing.Point(344, 103)
        Me.label7.Name = "label7"
        Me.label7.Size = New System.Drawing.Size(96, 20)
        Me.label7.TabIndex = 50
        Me.label7.Text = "Imap Password"
        Me.label7.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'textBoxLicenseKey
        '
        Me.textBoxLicenseKey.Location = New System.Drawing.Point(440, 7)
        Me.textBoxLicenseKey.Name = "textBoxLicenseKey"
        Me.textBoxLicenseKey.Size = New System.Drawing.Size(120, 20)
        Me.textBoxLicenseKey.TabIndex = 40
        Me.textBoxLicenseKey.Text = ""
        '
        'label8
        '
        Me.label8.Location = New System.Drawing.Point(344, 7)
        Me.label8.Name = "label8"
        Me.label8.Size = New System.Drawing.Size(96, 20)
        Me.label8.TabIndex = 55
        Me.label8.Text = "License Key"
        Me.label8.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'checkBoxTrySecureAuth
        '
        Me.checkBoxTrySecureAuth.Location = New System.Drawing.Point(344, 128)
        Me.checkBoxTrySecureAuth.Name = "checkBoxTrySecureAuth"
        Me.checkBoxTrySecureAuth.Size = New System.Drawing.Size(216, 20)
        Me.checkBoxTrySecureAuth.TabIndex = 60
        Me.checkBoxTrySecureAuth.Text = "Use Secure Authentication if possible"
        '
        'FormMain
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(570, 311)
        Me.Controls.Add(Me.checkBoxTrySecureAuth)
        Me.Controls.Add(Me.label9)
        Me.Controls.Add(Me.panel2)
        Me.Controls.Add(Me.textBoxAttachments)
        Me.Controls.Add(Me.buttonLastMessage)
        Me.Controls.Add(Me.textBoxImapServer)
        Me.Controls.Add(Me.panel1)
        Me.Controls.Add(Me.textBoxFrom)
        Me.Controls.Add(Me.label1)
        Me.Controls.Add(Me.label2)
        Me.Controls.Add(Me.label3)
        Me.Controls.Add(Me.label4)
        Me.Controls.Add(Me.textBoxTo)
        Me.Controls.Add(Me.textBoxSubject)
        Me.Controls.Add(Me.textBoxBody)
        Me.Controls.Add(Me.textBoxImapUserName)
        Me.Controls.Add(Me.textBoxImapPassword)
        Me.Controls.Add(Me.label5)
        Me.Controls.Add(Me.label6)
        Me.Controls.Add(Me.label7)
        Me.Controls.Add(Me.textBoxLicenseKey)
        Me.Controls.Add(Me.label8)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormMain"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "MailBee.NET IMAP Demo 1 VB.NET"
        Me.ResumeLayout(False)

    End Sub

End Class
