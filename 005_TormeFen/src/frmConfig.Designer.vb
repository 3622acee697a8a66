Partial Public Class frmConfig
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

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
    Friend WithEvents chkShowStats As System.Windows.Forms.CheckBox
    Friend WithEvents chkAutoRead As System.Windows.Forms.CheckBox
    Friend WithEvents chkAutoCheck As System.Windows.Forms.CheckBox
    Friend WithEvents cmdFolders As System.Windows.Forms.Button
    Friend WithEvents chkDisplayReportConfirm As System.Windows.Forms.CheckBox
    Friend WithEvents cmdSelectSpamFolder As System.Windows.Forms.Button
    Friend WithEvents chkMoveToFolder As System.Windows.Forms.CheckBox
    Friend WithEvents txtSpamFolder As System.Windows.Forms.TextBox
    Friend WithEvents cmdImport As System.Windows.Forms.Button
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents lblImport As System.Windows.Forms.Label
    Friend WithEvents chkAlertNewSpam As System.Windows.Forms.CheckBox
    Friend WithEvents lblConfiguration As System.Windows.Forms.Label
    Friend WithEvents lnkLaunch As System.Windows.Forms.LinkLabel
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(frmConfig))
        Me.cmdOK = New System.Windows.Forms.Button
        Me.txtSpamFolder = New System.Windows.Forms.TextBox
        Me.chkMoveToFolder = New System.Windows.Forms.CheckBox
        Me.cmdSelectSpamFolder = New System.Windows.Forms.Button
        Me.chkDisplayReportConfirm = New System.Windows.Forms.CheckBox
        Me.cmdFolders = New System.Windows.Forms.Button
        Me.chkAutoCheck = New System.Windows.Forms.CheckBox
        Me.chkAutoRead = New System.Windows.Forms.CheckBox
        Me.chkShowStats = New System.Windows.Forms.CheckBox
        Me.lblImport = New System.Windows.Forms.Label
        Me.cmdImport = New System.Windows.Forms.Button
        Me.chkAlertNewSpam = New System.Windows.Forms.CheckBox
        Me.cmdCancel = New System.Windows.Forms.Button
        Me.lnkLaunch = New System.Windows.Forms.LinkLabel
        Me.lblConfiguration = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'cmdOK
        '
        Me.cmdOK.BackColor = System.Drawing.Color.FromArgb(CType(204, Byte), CType(204, Byte), CType(204, Byte))
        Me.cmdOK.Location = New System.Drawing.Point(8, 224)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(88, 23)
        Me.cmdOK.TabIndex = 5
        Me.cmdOK.Text = "&OK"
        '
        'txtSpamFolder
        '
        Me.txtSpamFolder.Enabled = False
        Me.txtSpamFolder.Location = New System.Drawing.Point(176, 104)
        Me.txtSpamFolder.Name = "txtSpamFolder"
        Me.txtSpamFolder.TabIndex = 15
        Me.txtSpamFolder.Text = ""
        '
        'chkMoveToFolder
        '
        Me.chkMoveToFolder.Checked = True
        Me.chkMoveToFolder.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkMoveToFolder.Location = New System.Drawing.Point(8, 104)
        Me.chkMoveToFolder.Name = "chkMoveToFolder"
        Me.chkMoveToFolder.Size = New System.Drawing.Size(152, 24)
        Me.chkMoveToFolder.TabIndex = 14
        Me.chkMoveToFolder.Text = "Move Spam to Folder"
        '
        'cmdSelectSpamFolder
        '
        Me.cmdSelectSpamFolder.BackColor = System.Drawing.Color.FromArgb(CType(204, Byte), CType(204, Byte), CType(204, Byte))
        Me.cmdSelectSpamFolder.Location = New System.Drawing.Point(288, 104)
        Me.cmdSelectSpamFolder.Name = "cmdSelectSpamFolder"
        Me.cmdSelectSpamFolder.Size = New System.Drawing.Size(72, 23)
        Me.cmdSelectSpamFolder.TabIndex = 13
        Me.cmdSelectSpamFolder.Text = "&Select..."
        '
        'chkDisplayReportConfirm
        '
        Me.chkDisplayReportConfirm.Checked = True
        Me.chkDisplayReportConfirm.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkDisplayReportConfirm.Location = New System.Drawing.Point(8, 128)
        Me.chkDisplayReportConfirm.Name = "chkDisplayReportConfirm"
        Me.chkDisplayReportConfirm.Size = New System.Drawing.Size(264, 24)
        Me.chkDisplayReportConfirm.TabIndex = 12
        Me.chkDisplayReportConfirm.Text = "Display Confirmation when I report spam"
        '
        'cmdFolders
        '
        Me.cmdFolders.BackColor = System.Drawing.Color.FromArgb(CType(204, Byte), CType(204, Byte), CType(204, Byte))
        Me.cmdFolders.Location = New System.Drawing.Point(288, 80)
        Me.cmdFolders.Name = "cmdFolders"
        Me.cmdFolders.Size = New System.Drawing.Size(72, 23)
        Me.cmdFolders.TabIndex = 11
        Me.cmdFolders.Text = "&Folders..."
        '
        'chkAutoCheck
        '
        Me.chkAutoCheck.Checked = True
        Me.chkAutoCheck.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkAutoCheck.Location = New System.Drawing.Point(8, 80)
        Me.chkAutoCheck.Name = "chkAutoCheck"
        Me.chkAutoCheck.Size = New System.Drawing.Size(280, 24)
        Me.chkAutoCheck.TabIndex = 10
        Me.chkAutoCheck.Text = "Automatically check for Spam as New Mail Arrives"
        '
        'chkAutoRead
        '
        Me.chkAutoRead.Checked = True
        Me.chkAutoRead.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkAutoRead.Location = New System.Drawing.Point(8, 56)
        Me.chkAutoRead.Name = "chkAutoRead"
        Me.chkAutoRead.Size = New System.Drawing.Size(296, 24)
        Me.chkAutoRead.TabIndex = 9
        Me.chkAutoRead.Text = "Automatically Mark Spam as Read"
        '
        'chkShowStats
        '
        Me.chkShowStats.Checked = True
        Me.chkShowStats.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkShowStats.Location = New System.Drawing.Point(8, 32)
        Me.chkShowStats.Name = "chkShowStats"
        Me.chkShowStats.Size = New System.Drawing.Size(264, 24)
        Me.chkShowStats.TabIndex = 7
        Me.chkShowStats.Text = "Show Stats On Toolbar"
        '
        'lblImport
        '
        Me.lblImport.Location = New System.Drawing.Point(8, 184)
        Me.lblImport.Name = "lblImport"
        Me.lblImport.Size = New System.Drawing.Size(344, 16)
        Me.lblImport.TabIndex = 19
        Me.lblImport.Text = "Import Contacts from your Outlook Address Book into your SafeList"
        '
        'cmdImport
        '
        Me.cmdImport.BackColor = System.Drawing.Color.FromArgb(CType(204, Byte), CType(204, Byte), CType(204, Byte))
        Me.cmdImport.Location = New System.Drawing.Point(352, 184)
        Me.cmdImport.Name = "cmdImport"
        Me.cmdImport.Size = New System.Drawing.Size(64, 23)
        Me.cmdImport.TabIndex = 18
        Me.cmdImport.Text = "&Import"
        '
        'chkAlertNewSpam
        '
        Me.chkAlertNewSpam.Checked = True
        Me.chkAlertNewSpam.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkAlertNewSpam.Location = New System.Drawing.Point(8, 152)
        Me.chkAlertNewSpam.Name = "chkAlertNewSpam"
        Me.chkAlertNewSpam.Size = New System.Drawing.Size(264, 24)
        Me.chkAlertNewSpam.TabIndex = 20
        Me.chkAlertNewSpam.Text = "Alert me when new spam is found"
        '
        'cmdCancel
        '
        Me.cmdCancel.BackColor = System.Drawing.Color.FromArgb(CType(204, Byte), CType(204, Byte), CType(204, Byte))
        Me.cmdCancel.Location = New System.Drawing.Point(112, 224)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(88, 23)
        Me.cmdCancel.TabIndex = 21
        Me.cmdCancel.Text = "&Cancel"
        '
        'lnkLaunch
        '
        Me.lnkLaunch.Location = New System.Drawing.Point(272, 224)
        Me.lnkLaunch.Name = "lnkLaunch"
        Me.lnkLaunch.Size = New System.Drawing.Size(152, 24)
        Me.lnkLaunch.TabIndex = 22
        Me.lnkLaunch.TabStop = True
        Me.lnkLaunch.Text = "Launch Spam Control Panel"
        Me.lnkLaunch.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblConfiguration
        '
        Me.lblConfiguration.Font = New System.Drawing.Font("Tahoma", 11.25!, System.Drawing.FontStyle.Bold)
        Me.lblConfiguration.Location = New System.Drawing.Point(8, 8)
        Me.lblConfiguration.Name = "lblConfiguration"
        Me.lblConfiguration.Size = New System.Drawing.Size(424, 24)
        Me.lblConfiguration.TabIndex = 23
        Me.lblConfiguration.Text = "Outlook Configuration"
        '
        'frmConfig
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.BackColor = System.Drawing.Color.FromArgb(CType(204, Byte), CType(204, Byte), CType(204, Byte))
        Me.BackgroundImage = CType(resources.GetObject("$this.BackgroundImage"), System.Drawing.Image)
        Me.ClientSize = New System.Drawing.Size(448, 269)
        Me.Controls.Add(Me.lblConfiguration)
        Me.Controls.Add(Me.lnkLaunch)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.chkAlertNewSpam)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.chkDisplayReportConfirm)
        Me.Controls.Add(Me.cmdImport)
        Me.Controls.Add(Me.chkAutoCheck)
        Me.Controls.Add(Me.chkAutoRead)
        Me.Controls.Add(Me.chkShowStats)
        Me.Controls.Add(Me.lblImport)
        Me.Controls.Add(Me.txtSpamFolder)
        Me.Controls.Add(Me.chkMoveToFolder)
        Me.Controls.Add(Me.cmdSelectSpamFolder)
        Me.Controls.Add(Me.cmdFolders)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmConfig"
        Me.Text = "SellaRa: Outlook Configuration"
        Me.ResumeLayout(False)

    End Sub

#End Region

End Class
