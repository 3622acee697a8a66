<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmConfig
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
    Friend WithEvents cmdSave As System.Windows.Forms.Button
    Friend WithEvents chkAttemptUnsub As System.Windows.Forms.CheckBox
    Friend WithEvents lblConfigure As System.Windows.Forms.Label
    Friend WithEvents lblEmail As System.Windows.Forms.Label
    Friend WithEvents lblPass As System.Windows.Forms.Label
    Friend WithEvents pnlSafeListInfo As System.Windows.Forms.Panel
    Friend WithEvents lblInfo2 As System.Windows.Forms.Label
    Friend WithEvents lblHeader As System.Windows.Forms.Label
    Friend WithEvents lblInfo As System.Windows.Forms.Label
    Friend WithEvents lblsettings As System.Windows.Forms.Label
    Friend WithEvents pnlUnsubSettings As System.Windows.Forms.Panel
    Friend WithEvents pnlEmail As System.Windows.Forms.Panel
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents lblSecondary As System.Windows.Forms.Label
    Friend WithEvents lstSecondary As System.Windows.Forms.ListBox
    Friend WithEvents cmdAdd As System.Windows.Forms.Button
    Friend WithEvents cmdRemove As System.Windows.Forms.Button
    Friend WithEvents lblEmailAddress As System.Windows.Forms.Label
    Friend WithEvents chkOnlyAccept As System.Windows.Forms.CheckBox
    Friend WithEvents chkNotify As System.Windows.Forms.CheckBox
    Friend WithEvents chkOnlySafeSenders As System.Windows.Forms.CheckBox


    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(frmConfig))
        Me.cmdSave = New System.Windows.Forms.Button()
        Me.lblEmail = New System.Windows.Forms.Label()
        Me.lblPass = New System.Windows.Forms.Label()
        Me.chkAttemptUnsub = New System.Windows.Forms.CheckBox()
        Me.lblConfigure = New System.Windows.Forms.Label()
        Me.pnlSafeListInfo = New System.Windows.Forms.Panel()
        Me.lblInfo2 = New System.Windows.Forms.Label()
        Me.lblHeader = New System.Windows.Forms.Label()
        Me.lblInfo = New System.Windows.Forms.Label()
        Me.lblsettings = New System.Windows.Forms.Label()
        Me.pnlUnsubSettings = New System.Windows.Forms.Panel()
        Me.chkOnlyAccept = New System.Windows.Forms.CheckBox()
        Me.chkOnlySafeSenders = New System.Windows.Forms.CheckBox()
        Me.chkNotify = New System.Windows.Forms.CheckBox()
        Me.pnlEmail = New System.Windows.Forms.Panel()
        Me.cmdRemove = New System.Windows.Forms.Button()
        Me.cmdAdd = New System.Windows.Forms.Button()
        Me.lblSecondary = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.lstSecondary = New System.Windows.Forms.ListBox()
        Me.lblEmailAddress = New System.Windows.Forms.Label()
        Me.pnlSafeListInfo.SuspendLayout()
        Me.pnlUnsubSettings.SuspendLayout()
        Me.pnlEmail.SuspendLayout()
        Me.SuspendLayout()
        '
        'cmdSave
        '
        Me.cmdSave.BackColor = System.Drawing.Color.FromArgb(CType(CType(204, Byte), Integer), CType(CType(204, Byte), Integer), CType(CType(204, Byte), Integer))
        Me.cmdSave.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdSave.Location = New System.Drawing.Point(345, 95)
        Me.cmdSave.Name = "cmdSave"
        Me.cmdSave.Size = New System.Drawing.Size(101, 23)
        Me.cmdSave.TabIndex = 8
        Me.cmdSave.Text = "Apply Changes"
        '
        'lblEmail
        '
        Me.lblEmail.BackColor = System.Drawing.Color.FromArgb(CType(CType(204, Byte), Integer), CType(CType(204, Byte), Integer), CType(CType(204, Byte), Integer))
        Me.lblEmail.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblEmail.Location = New System.Drawing.Point(-96, 24)
        Me.lblEmail.Name = "lblEmail"
        Me.lblEmail.Size = New System.Drawing.Size(96, 16)
        Me.lblEmail.TabIndex = 37
        Me.lblEmail.Text = "Email Address"
        '
        'lblPass
        '
        Me.lblPass.BackColor = System.Drawing.Color.FromArgb(CType(CType(204, Byte), Integer), CType(CType(204, Byte), Integer), CType(CType(204, Byte), Integer))
        Me.lblPass.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPass.Location = New System.Drawing.Point(-96, 48)
        Me.lblPass.Name = "lblPass"
        Me.lblPass.Size = New System.Drawing.Size(96, 16)
        Me.lblPass.TabIndex = 38
        Me.lblPass.Text = "Password"
        '
        'chkAttemptUnsub
        '
        Me.chkAttemptUnsub.BackColor = System.Drawing.Color.FromArgb(CType(CType(204, Byte), Integer), CType(CType(204, Byte), Integer), CType(CType(204, Byte), Integer))
        Me.chkAttemptUnsub.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkAttemptUnsub.Location = New System.Drawing.Point(18, 30)
        Me.chkAttemptUnsub.Name = "chkAttemptUnsub"
        Me.chkAttemptUnsub.Size = New System.Drawing.Size(368, 24)
        Me.chkAttemptUnsub.TabIndex = 45
        Me.chkAttemptUnsub.Text = "Attempt to Unsubscribe me from Trusted Adverstisers"
        '
        'lblConfigure
        '
        Me.lblConfigure.Font = New System.Drawing.Font("Tahoma", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblConfigure.Location = New System.Drawing.Point(16, 8)
        Me.lblConfigure.Name = "lblConfigure"
        Me.lblConfigure.Size = New System.Drawing.Size(280, 24)
        Me.lblConfigure.TabIndex = 46
        Me.lblConfigure.Text = "Protected Email Addresses"
        '
        'pnlSafeListInfo
        '
        Me.pnlSafeListInfo.BackColor = System.Drawing.Color.Gainsboro
        Me.pnlSafeListInfo.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlSafeListInfo.Controls.Add(Me.lblInfo2)
        Me.pnlSafeListInfo.Controls.Add(Me.lblHeader)
        Me.pnlSafeListInfo.Controls.Add(Me.lblInfo)
        Me.pnlSafeListInfo.Location = New System.Drawing.Point(488, 20)
        Me.pnlSafeListInfo.Name = "pnlSafeListInfo"
        Me.pnlSafeListInfo.Size = New System.Drawing.Size(217, 312)
        Me.pnlSafeListInfo.TabIndex = 49
        '
        'lblInfo2
        '
        Me.lblInfo2.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblInfo2.Location = New System.Drawing.Point(8, 121)
        Me.lblInfo2.Name = "lblInfo2"
        Me.lblInfo2.Size = New System.Drawing.Size(199, 102)
        Me.lblInfo2.TabIndex = 2
        Me.lblInfo2.Text = "In addition, you can modify your Safe Unsubscribe settings and the frequency you " & _
        "would like SellaRa to search for unsubscribe mechanisms within spam messages yo" & _
        "u receive.  "
        '
        'lblHeader
        '
        Me.lblHeader.Font = New System.Drawing.Font("Tahoma", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblHeader.Location = New System.Drawing.Point(8, 8)
        Me.lblHeader.Name = "lblHeader"
        Me.lblHeader.Size = New System.Drawing.Size(120, 24)
        Me.lblHeader.TabIndex = 1
        Me.lblHeader.Text = "Configure"
        '
        'lblInfo
        '
        Me.lblInfo.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblInfo.Location = New System.Drawing.Point(8, 38)
        Me.lblInfo.Name = "lblInfo"
        Me.lblInfo.Size = New System.Drawing.Size(199, 77)
        Me.lblInfo.TabIndex = 0
        Me.lblInfo.Text = "SellaRa automatically protects your primary email address as well as several sec" & _
        "ondary addresses that you check from your computer."
        '
        'lblsettings
        '
        Me.lblsettings.Font = New System.Drawing.Font("Tahoma", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblsettings.Location = New System.Drawing.Point(16, 8)
        Me.lblsettings.Name = "lblsettings"
        Me.lblsettings.Size = New System.Drawing.Size(280, 24)
        Me.lblsettings.TabIndex = 50
        Me.lblsettings.Text = "Additional Settings"
        '
        'pnlUnsubSettings
        '
        Me.pnlUnsubSettings.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlUnsubSettings.Controls.Add(Me.lblsettings)
        Me.pnlUnsubSettings.Controls.Add(Me.chkAttemptUnsub)
        Me.pnlUnsubSettings.Controls.Add(Me.cmdSave)
        Me.pnlUnsubSettings.Controls.Add(Me.chkOnlyAccept)
        Me.pnlUnsubSettings.Controls.Add(Me.chkOnlySafeSenders)
        Me.pnlUnsubSettings.Controls.Add(Me.chkNotify)
        Me.pnlUnsubSettings.Location = New System.Drawing.Point(20, 204)
        Me.pnlUnsubSettings.Name = "pnlUnsubSettings"
        Me.pnlUnsubSettings.Size = New System.Drawing.Size(456, 128)
        Me.pnlUnsubSettings.TabIndex = 51
        '
        'chkOnlyAccept
        '
        Me.chkOnlyAccept.Location = New System.Drawing.Point(18, 54)
        Me.chkOnlyAccept.Name = "chkOnlyAccept"
        Me.chkOnlyAccept.Size = New System.Drawing.Size(420, 24)
        Me.chkOnlyAccept.TabIndex = 53
        Me.chkOnlyAccept.Text = "Only Accept Email Sent to my protected email addresses"
        '
        'chkOnlySafeSenders
        '
        Me.chkOnlySafeSenders.Location = New System.Drawing.Point(18, 102)
        Me.chkOnlySafeSenders.Name = "chkOnlySafeSenders"
        Me.chkOnlySafeSenders.Size = New System.Drawing.Size(339, 24)
        Me.chkOnlySafeSenders.TabIndex = 55
        Me.chkOnlySafeSenders.Text = "Only Accept Emails from People on My SafeList"
        '
        'chkNotify
        '
        Me.chkNotify.Location = New System.Drawing.Point(18, 78)
        Me.chkNotify.Name = "chkNotify"
        Me.chkNotify.Size = New System.Drawing.Size(339, 24)
        Me.chkNotify.TabIndex = 54
        Me.chkNotify.Text = "Notify Me When New Spam is Received"
        '
        'pnlEmail
        '
        Me.pnlEmail.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlEmail.Controls.Add(Me.cmdRemove)
        Me.pnlEmail.Controls.Add(Me.cmdAdd)
        Me.pnlEmail.Controls.Add(Me.lblSecondary)
        Me.pnlEmail.Controls.Add(Me.Label1)
        Me.pnlEmail.Controls.Add(Me.lstSecondary)
        Me.pnlEmail.Controls.Add(Me.lblEmailAddress)
        Me.pnlEmail.Controls.Add(Me.lblEmail)
        Me.pnlEmail.Controls.Add(Me.lblPass)
        Me.pnlEmail.Controls.Add(Me.lblConfigure)
        Me.pnlEmail.Location = New System.Drawing.Point(20, 21)
        Me.pnlEmail.Name = "pnlEmail"
        Me.pnlEmail.Size = New System.Drawing.Size(456, 180)
        Me.pnlEmail.TabIndex = 52
        '
        'cmdRemove
        '
        Me.cmdRemove.Location = New System.Drawing.Point(384, 96)
        Me.cmdRemove.Name = "cmdRemove"
        Me.cmdRemove.Size = New System.Drawing.Size(56, 24)
        Me.cmdRemove.TabIndex = 52
        Me.cmdRemove.Text = "Remove"
        '
        'cmdAdd
        '
        Me.cmdAdd.Location = New System.Drawing.Point(384, 64)
        Me.cmdAdd.Name = "cmdAdd"
        Me.cmdAdd.Size = New System.Drawing.Size(56, 24)
        Me.cmdAdd.TabIndex = 51
        Me.cmdAdd.Text = "Add"
        '
        'lblSecondary
        '
        Me.lblSecondary.Location = New System.Drawing.Point(16, 48)
        Me.lblSecondary.Name = "lblSecondary"
        Me.lblSecondary.Size = New System.Drawing.Size(168, 16)
        Me.lblSecondary.TabIndex = 50
        Me.lblSecondary.Text = "Secondary Addresses:"
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(16, 32)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(96, 16)
        Me.Label1.TabIndex = 49
        Me.Label1.Text = "Primary Address:"
        '
        'lstSecondary
        '
        Me.lstSecondary.Location = New System.Drawing.Point(17, 65)
        Me.lstSecondary.Name = "lstSecondary"
        Me.lstSecondary.Size = New System.Drawing.Size(353, 95)
        Me.lstSecondary.TabIndex = 48
        '
        'lblEmailAddress
        '
        Me.lblEmailAddress.Location = New System.Drawing.Point(112, 32)
        Me.lblEmailAddress.Name = "lblEmailAddress"
        Me.lblEmailAddress.Size = New System.Drawing.Size(160, 16)
        Me.lblEmailAddress.TabIndex = 47
        '
        'frmConfig
        '
        Me.AutoScale = False
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(204, Byte), Integer), CType(CType(204, Byte), Integer), CType(CType(204, Byte), Integer))
        Me.BackgroundImage = CType(resources.GetObject("$this.BackgroundImage"), System.Drawing.Image)
        Me.ClientSize = New System.Drawing.Size(720, 352)
        Me.Controls.Add(Me.pnlUnsubSettings)
        Me.Controls.Add(Me.pnlSafeListInfo)
        Me.Controls.Add(Me.pnlEmail)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmConfig"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "+"
        Me.pnlSafeListInfo.ResumeLayout(False)
        Me.pnlUnsubSettings.ResumeLayout(False)
        Me.pnlEmail.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
