Partial Public Class FormMain

#Region "Windows Form Designer generated code"

    Friend WithEvents columnHeader5 As System.Windows.Forms.ColumnHeader
    Friend WithEvents columnHeader4 As System.Windows.Forms.ColumnHeader
    Friend WithEvents imageListMsgIcons As System.Windows.Forms.ImageList
    Friend WithEvents columnHeader2 As System.Windows.Forms.ColumnHeader
    Friend WithEvents label3 As System.Windows.Forms.Label
    Friend WithEvents columnHeader1 As System.Windows.Forms.ColumnHeader
    Friend WithEvents label4 As System.Windows.Forms.Label
    Friend WithEvents checkBoxNewerFirst As System.Windows.Forms.CheckBox
    Friend WithEvents listViewMsgs As System.Windows.Forms.ListView
    Friend WithEvents columnHeader6 As System.Windows.Forms.ColumnHeader
    Friend WithEvents label2 As System.Windows.Forms.Label
    Friend WithEvents columnHeader3 As System.Windows.Forms.ColumnHeader
    Friend WithEvents textBoxPop3Password As System.Windows.Forms.TextBox
    Friend WithEvents textBoxPop3User As System.Windows.Forms.TextBox
    Friend WithEvents checkBoxTrySecureAuth As System.Windows.Forms.CheckBox
    Friend WithEvents textBoxPop3Server As System.Windows.Forms.TextBox
    Friend WithEvents buttonAbortAndClose As System.Windows.Forms.Button
    Friend WithEvents textBoxKey As System.Windows.Forms.TextBox
    Friend WithEvents labelStatus As System.Windows.Forms.Label
    Friend WithEvents label1 As System.Windows.Forms.Label
    Friend WithEvents buttonGetMailList As System.Windows.Forms.Button

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso Not (components Is Nothing) Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required method for Designer support - do not modify
    'the contents of this method with the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(FormMain))
        Me.checkBoxTrySecureAuth = New System.Windows.Forms.CheckBox
        Me.buttonAbortAndClose = New System.Windows.Forms.Button
        Me.labelStatus = New System.Windows.Forms.Label
        Me.buttonGetMailList = New System.Windows.Forms.Button
        Me.label1 = New System.Windows.Forms.Label
        Me.textBoxKey = New System.Windows.Forms.TextBox
        Me.textBoxPop3Server = New System.Windows.Forms.TextBox
        Me.textBoxPop3User = New System.Windows.Forms.TextBox
        Me.textBoxPop3Password = New System.Windows.Forms.TextBox
        Me.columnHeader3 = New System.Windows.Forms.ColumnHeader
        Me.label2 = New System.Windows.Forms.Label
        Me.listViewMsgs = New System.Windows.Forms.ListView
        Me.columnHeader1 = New System.Windows.Forms.ColumnHeader
        Me.columnHeader2 = New System.Windows.Forms.ColumnHeader
        Me.columnHeader4 = New System.Windows.Forms.ColumnHeader
        Me.columnHeader5 = New System.Windows.Forms.ColumnHeader
        Me.columnHeader6 = New System.Windows.Forms.ColumnHeader
        Me.imageListMsgIcons = New System.Windows.Forms.ImageList(Me.components)
        Me.label3 = New System.Windows.Forms.Label
        Me.label4 = New System.Windows.Forms.Label
        Me.checkBoxNewerFirst = New System.Windows.Forms.CheckBox
        Me.SuspendLayout()
        '
        'checkBoxTrySecureAuth
        '
        Me.checkBoxTrySecureAuth.Location = New System.Drawing.Point(288, 28)
        Me.checkBoxTrySecureAuth.Name = "checkBoxTrySecureAuth"
        Me.checkBoxTrySecureAuth.Size = New System.Drawing.Size(216, 20)
        Me.checkBoxTrySecureAuth.TabIndex = 19
        Me.checkBoxTrySecureAuth.Text = "Use Secure Authentication if possible"
        '
        'buttonAbortAndClose
        '
        Me.buttonAbortAndClose.Location = New System.Drawing.Point(492, 2)
        Me.buttonAbortAndClose.Name = "buttonAbortAndClose"
        Me.buttonAbortAndClose.Size = New System.Drawing.Size(96, 23)
        Me.buttonAbortAndClose.TabIndex = 22
        Me.buttonAbortAndClose.Text = "Abort and Close"
        '
        'labelStatus
        '
        Me.labelStatus.Location = New System.Drawing.Point(4, 106)
        Me.labelStatus.Name = "labelStatus"
        Me.labelStatus.Size = New System.Drawing.Size(592, 23)
        Me.labelStatus.TabIndex = 18
        Me.labelStatus.Text = "Not Connected..."
        Me.labelStatus.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'buttonGetMailList
        '
        Me.buttonGetMailList.Location = New System.Drawing.Point(288, 54)
        Me.buttonGetMailList.Name = "buttonGetMailList"
        Me.buttonGetMailList.Size = New System.Drawing.Size(168, 23)
        Me.buttonGetMailList.TabIndex = 20
        Me.buttonGetMailList.Text = "Get List of Messages"
        '
        'label1
        '
        Me.label1.Location = New System.Drawing.Point(4, 2)
        Me.label1.Name = "label1"
        Me.label1.Size = New System.Drawing.Size(120, 20)
        Me.label1.TabIndex = 15
        Me.label1.Text = "MailBee License Key:"
        Me.label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'textBoxKey
        '
        Me.textBoxKey.Location = New System.Drawing.Point(132, 2)
        Me.textBoxKey.Name = "textBoxKey"
        Me.textBoxKey.Size = New System.Drawing.Size(144, 20)
        Me.textBoxKey.TabIndex = 9
        Me.textBoxKey.Text = ""
        '
        'textBoxPop3Server
        '
        Me.textBoxPop3Server.Location = New System.Drawing.Point(132, 28)
        Me.textBoxPop3Server.Name = "textBoxPop3Server"
        Me.textBoxPop3Server.Size = New System.Drawing.Size(144, 20)
        Me.textBoxPop3Server.TabIndex = 10
        Me.textBoxPop3Server.Text = ""
        '
        'textBoxPop3User
        '
        Me.textBoxPop3User.Location = New System.Drawing.Point(132, 54)
        Me.textBoxPop3User.Name = "textBoxPop3User"
        Me.textBoxPop3User.Size = New System.Drawing.Size(144, 20)
        Me.textBoxPop3User.TabIndex = 11
        Me.textBoxPop3User.Text = ""
        '
        'textBoxPop3Password
        '
        Me.textBoxPop3Password.Location = New System.Drawing.Point(132, 80)
        Me.textBoxPop3Password.Name = "textBoxPop3Password"
        Me.textBoxPop3Password.PasswordChar = "*"c
        Me.textBoxPop3Password.Size = New System.Drawing.Size(144, 20)
        Me.textBoxPop3Password.TabIndex = 16
        Me.textBoxPop3Password.Text = ""
        '
        'columnHeader3
        '
        Me.columnHeader3.Text = "To"
        Me.columnHeader3.Width = 120
        '
        'label2
        '
        Me.label2.Location = New System.Drawing.Point(4, 54)
        Me.label2.Name = "label2"
        Me.label2.Size = New System.Drawing.Size(120, 20)
        Me.label2.TabIndex = 14
        Me.label2.Text = "POP3 UserName:"
        Me.label2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'listViewMsgs
        '
        Me.listViewMsgs.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.columnHeader1, Me.columnHeader2, Me.columnHeader3, Me.columnHeader4, Me.columnHeader5, Me.columnHeader6})
        Me.listViewMsgs.FullRowSelect = True
        Me.listViewMsgs.Location = New System.Drawing.Point(-4, 130)
        Me.listViewMsgs.MultiSelect = False
        Me.listViewMsgs.Name = "listViewMsgs"
        Me.listViewMsgs.Size = New System.Drawing.Size(592, 232)
        Me.listViewMsgs.StateImageList = Me.imageListMsgIcons
        Me.listViewMsgs.TabIndex = 21
        Me.listViewMsgs.View = System.Windows.Forms.View.Details
        '
        'columnHeader1
        '
        Me.columnHeader1.Text = ""
        Me.columnHeader1.Width = 12
        '
        'columnHeader2
        '
        Me.columnHeader2.Text = "From"
        Me.columnHeader2.Width = 120
        '
        'columnHeader4
        '
        Me.columnHeader4.Text = "Subject"
        Me.columnHeader4.Width = 120
        '
        'columnHeader5
        '
        Me.columnHeader5.Text = "Date"
        Me.columnHeader5.Width = 120
        '
        'columnHeader6
        '
        Me.columnHeader6.Text = "Size"
        Me.columnHeader6.Width = 72
        '
        'imageListMsgIcons
        '
        Me.imageListMsgIcons.ImageSize = New System.Drawing.Size(13, 14)
        Me.imageListMsgIcons.ImageStream = CType(resources.GetObject("imageListMsgIcons.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.imageListMsgIcons.TransparentColor = System.Drawing.Color.Transparent
        '
        'label3
        '
        Me.label3.Location = New System.Drawing.Point(4, 28)
        Me.label3.Name = "label3"
        Me.label3.Size = New System.Drawing.Size(120, 20)
        Me.label3.TabIndex = 13
        Me.label3.Text = "POP3 Server:"
        Me.label3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'label4
        '
        Me.label4.Location = New System.Drawing.Point(4, 80)
        Me.label4.Name = "label4"
        Me.label4.Size = New System.Drawing.Size(120, 20)
        Me.label4.TabIndex = 12
        Me.label4.Text = "POP3 Password:"
        Me.label4.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'checkBoxNewerFirst
        '
        Me.checkBoxNewerFirst.Location = New System.Drawing.Point(288, 2)
        Me.checkBoxNewerFirst.Name = "checkBoxNewerFirst"
        Me.checkBoxNewerFirst.Size = New System.Drawing.Size(200, 20)
        Me.checkBoxNewerFirst.TabIndex = 17
        Me.checkBoxNewerFirst.Text = "List Newer Messages First"
        '
        'FormMain
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(592, 365)
        Me.Controls.Add(Me.buttonAbortAndClose)
        Me.Controls.Add(Me.labelStatus)
        Me.Controls.Add(Me.buttonGetMailList)
        Me.Controls.Add(Me.label1)
        Me.Controls.Add(Me.textBoxKey)
        Me.Controls.Add(Me.textBoxPop3Server)
        Me.Controls.Add(Me.textBoxPop3User)
        Me.Controls.Add(Me.textBoxPop3Password)
        Me.Controls.Add(Me.label2)
        Me.Controls.Add(Me.listViewMsgs)
        Me.Controls.Add(Me.label3)
        Me.Controls.Add(Me.label4)
        Me.Controls.Add(Me.checkBoxNewerFirst)
        Me.Controls.Add(Me.checkBoxTrySecureAuth)
        Me.Name = "FormMain"
        Me.Text = "MailBee.NET POP3 Demo 2 VB.NET"
        Me.ResumeLayout(False)

    End Sub
#End Region

End Class
