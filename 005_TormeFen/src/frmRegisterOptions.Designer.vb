Partial Public Class frmRegisterOptions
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
    Friend WithEvents cmdNext As System.Windows.Forms.Button
    Friend WithEvents grpSafeOptions As System.Windows.Forms.GroupBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents chkImportContacts As System.Windows.Forms.CheckBox
    Friend WithEvents chkImportSent As System.Windows.Forms.CheckBox
    Friend WithEvents chkSendEmail As System.Windows.Forms.CheckBox
    Friend WithEvents prgImport As System.Windows.Forms.ProgressBar
    Friend WithEvents lblStatus As System.Windows.Forms.Label
    Friend WithEvents tmrFlush As System.Windows.Forms.Timer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(frmRegisterOptions))
        Me.cmdNext = New System.Windows.Forms.Button
        Me.grpSafeOptions = New System.Windows.Forms.GroupBox
        Me.chkSendEmail = New System.Windows.Forms.CheckBox
        Me.chkImportSent = New System.Windows.Forms.CheckBox
        Me.chkImportContacts = New System.Windows.Forms.CheckBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.cmdCancel = New System.Windows.Forms.Button
        Me.prgImport = New System.Windows.Forms.ProgressBar
        Me.lblStatus = New System.Windows.Forms.Label
        Me.tmrFlush = New System.Windows.Forms.Timer(Me.components)
        Me.grpSafeOptions.SuspendLayout()
        Me.SuspendLayout()
        '
        'cmdNext
        '
        Me.cmdNext.BackColor = System.Drawing.Color.FromArgb(CType(204, Byte), CType(204, Byte), CType(204, Byte))
        Me.cmdNext.Location = New System.Drawing.Point(208, 296)
        Me.cmdNext.Name = "cmdNext"
        Me.cmdNext.TabIndex = 0
        Me.cmdNext.Text = "&OK"
        '
        'grpSafeOptions
        '
        Me.grpSafeOptions.Controls.Add(Me.chkSendEmail)
        Me.grpSafeOptions.Controls.Add(Me.chkImportSent)
        Me.grpSafeOptions.Controls.Add(Me.chkImportContacts)
        Me.grpSafeOptions.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.grpSafeOptions.Location = New System.Drawing.Point(16, 128)
        Me.grpSafeOptions.Name = "grpSafeOptions"
        Me.grpSafeOptions.Size = New System.Drawing.Size(608, 112)
        Me.grpSafeOptions.TabIndex = 6
        Me.grpSafeOptions.TabStop = False
        Me.grpSafeOptions.Text = "Import SafeList"
        '
        'chkSendEmail
        '
        Me.chkSendEmail.Location = New System.Drawing.Point(48, 80)
        Me.chkSendEmail.Name = "chkSendEmail"
        Me.chkSendEmail.Size = New System.Drawing.Size(360, 16)
        Me.chkSendEmail.TabIndex = 2
        Me.chkSendEmail.Text = "Automatically Send an Email to contacts Imported to your SafeList"
        '
        'chkImportSent
        '
        Me.chkImportSent.Checked = True
        Me.chkImportSent.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkImportSent.Location = New System.Drawing.Point(48, 56)
        Me.chkImportSent.Name = "chkImportSent"
        Me.chkImportSent.Size = New System.Drawing.Size(400, 16)
        Me.chkImportSent.TabIndex = 1
        Me.chkImportSent.Text = "Import Email Addresses from emails I have Sent in the past"
        '
        'chkImportContacts
        '
        Me.chkImportContacts.Checked = True
        Me.chkImportContacts.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkImportContacts.Location = New System.Drawing.Point(48, 32)
        Me.chkImportContacts.Name = "chkImportContacts"
        Me.chkImportContacts.Size = New System.Drawing.Size(392, 16)
        Me.chkImportContacts.TabIndex = 0
        Me.chkImportContacts.Text = "Import Email Addresses from my Outlook Contact List"
        '
        'Label1
        '
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(16, 16)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(416, 23)
        Me.Label1.TabIndex = 7
        Me.Label1.Text = "Import SafeList"
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(24, 40)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(592, 80)
        Me.Label2.TabIndex = 21
        Me.Label2.Text = "SellaRa utilizes a ""SafeList"" or a list of your trusted email addresses (such as " & _
            "family, friends and co-workers) so that certain email is always protected and nev" & _
            "er put into your Spam folder. While you can add one address to the SafeList at a " & _
            "time, we would also like to give you a chance to add all your current Outlook ""C" & _
            "ontacts"" and any individuals you have sent email to in the past to the SafeList." & _
            " Plus, you can let your contacts know that you are using new spam-fighting softwa" & _
            "re and assure them that their email will continue to arrive in your email inbox, " & _
            "because they have been added to your SellaRa SafeList."
        '
        'cmdCancel
        '
        Me.cmdCancel.BackColor = System.Drawing.Color.FromArgb(CType(204, Byte), CType(204, Byte), CType(204, Byte))
        Me.cmdCancel.Location = New System.Drawing.Point(312, 296)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.TabIndex = 22
        Me.cmdCancel.Text = "&Cancel"
        '
        'prgImport
        '
        Me.prgImport.Location = New System.Drawing.Point(64, 248)
        Me.prgImport.Name = "prgImport"
        Me.prgImport.Size = New System.Drawing.Size(504, 16)
        Me.prgImport.TabIndex = 23
        Me.prgImport.Visible = False
        '
        'lblStatus
        '
        Me.lblStatus.Location = New System.Drawing.Point(64, 272)
        Me.lblStatus.Name = "lblStatus"
        Me.lblStatus.Size = New System.Drawing.Size(504, 16)
        Me.lblStatus.TabIndex = 24
        Me.lblStatus.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'tmrFlush
        '
        Me.tmrFlush.Interval = 10
        '
        'frmRegisterOptions
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.BackColor = System.Drawing.Color.FromArgb(CType(204, Byte), CType(204, Byte), CType(204, Byte))
        Me.ClientSize = New System.Drawing.Size(642, 343)
        Me.Controls.Add(Me.lblStatus)
        Me.Controls.Add(Me.prgImport)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.grpSafeOptions)
        Me.Controls.Add(Me.cmdNext)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmRegisterOptions"
        Me.Text = "SellaRa - Import SafeList"
        Me.grpSafeOptions.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
