Partial Class frmBlocked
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
    Friend WithEvents cmdRemoveAllBlack As System.Windows.Forms.Button
    Friend WithEvents lstBlackList As System.Windows.Forms.ListBox
    Friend WithEvents cmdRemoveBlack As System.Windows.Forms.Button
    Friend WithEvents cmdAddBlack As System.Windows.Forms.Button
    Friend WithEvents lblInfo As System.Windows.Forms.Label
    Friend WithEvents lblHeader As System.Windows.Forms.Label
    Friend WithEvents lblInfo2 As System.Windows.Forms.Label
    Friend WithEvents cmdEditBlack As System.Windows.Forms.Button
    Friend WithEvents pnlSafeListInfo As System.Windows.Forms.Panel
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(frmBlocked))
        Me.cmdRemoveAllBlack = New System.Windows.Forms.Button
        Me.cmdRemoveBlack = New System.Windows.Forms.Button
        Me.cmdEditBlack = New System.Windows.Forms.Button
        Me.cmdAddBlack = New System.Windows.Forms.Button
        Me.lstBlackList = New System.Windows.Forms.ListBox
        Me.pnlSafeListInfo = New System.Windows.Forms.Panel
        Me.lblInfo2 = New System.Windows.Forms.Label
        Me.lblHeader = New System.Windows.Forms.Label
        Me.lblInfo = New System.Windows.Forms.Label
        Me.pnlSafeListInfo.SuspendLayout()
        Me.SuspendLayout()
        '
        'cmdRemoveAllBlack
        '
        Me.cmdRemoveAllBlack.BackColor = System.Drawing.Color.FromArgb(CType(204, Byte), CType(204, Byte), CType(204, Byte))
        Me.cmdRemoveAllBlack.Location = New System.Drawing.Point(287, 308)
        Me.cmdRemoveAllBlack.Name = "cmdRemoveAllBlack"
        Me.cmdRemoveAllBlack.TabIndex = 14
        Me.cmdRemoveAllBlack.Text = "Remove All"
        '
        'cmdRemoveBlack
        '
        Me.cmdRemoveBlack.BackColor = System.Drawing.Color.FromArgb(CType(204, Byte), CType(204, Byte), CType(204, Byte))
        Me.cmdRemoveBlack.Location = New System.Drawing.Point(199, 308)
        Me.cmdRemoveBlack.Name = "cmdRemoveBlack"
        Me.cmdRemoveBlack.TabIndex = 13
        Me.cmdRemoveBlack.Text = "&Remove"
        '
        'cmdEditBlack
        '
        Me.cmdEditBlack.BackColor = System.Drawing.Color.FromArgb(CType(204, Byte), CType(204, Byte), CType(204, Byte))
        Me.cmdEditBlack.Location = New System.Drawing.Point(111, 308)
        Me.cmdEditBlack.Name = "cmdEditBlack"
        Me.cmdEditBlack.TabIndex = 12
        Me.cmdEditBlack.Text = "&Edit"
        '
        'cmdAddBlack
        '
        Me.cmdAddBlack.BackColor = System.Drawing.Color.FromArgb(CType(204, Byte), CType(204, Byte), CType(204, Byte))
        Me.cmdAddBlack.Location = New System.Drawing.Point(23, 308)
        Me.cmdAddBlack.Name = "cmdAddBlack"
        Me.cmdAddBlack.TabIndex = 11
        Me.cmdAddBlack.Text = "&Add"
        '
        'lstBlackList
        '
        Me.lstBlackList.Location = New System.Drawing.Point(23, 20)
        Me.lstBlackList.Name = "lstBlackList"
        Me.lstBlackList.Size = New System.Drawing.Size(450, 277)
        Me.lstBlackList.TabIndex = 10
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
        Me.lblInfo2.Location = New System.Drawing.Point(8, 120)
        Me.lblInfo2.Name = "lblInfo2"
        Me.lblInfo2.Size = New System.Drawing.Size(200, 136)
        Me.lblInfo2.TabIndex = 2
        Me.lblInfo2.Text = "That message is then reported as spam to the SellaRa community.  Once enough memb" & _
        "ers report that message as spam it is Globally Blocked."
        '
        'lblHeader
        '
        Me.lblHeader.Font = New System.Drawing.Font("Tahoma", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblHeader.Location = New System.Drawing.Point(8, 8)
        Me.lblHeader.Name = "lblHeader"
        Me.lblHeader.Size = New System.Drawing.Size(120, 24)
        Me.lblHeader.TabIndex = 1
        Me.lblHeader.Text = "Blocked"
        '
        'lblInfo
        '
        Me.lblInfo.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblInfo.Location = New System.Drawing.Point(8, 40)
        Me.lblInfo.Name = "lblInfo"
        Me.lblInfo.Size = New System.Drawing.Size(200, 80)
        Me.lblInfo.TabIndex = 0
        Me.lblInfo.Text = "By clicking on the SellaRa button in your toolbar, you block a spammer from send" & _
        "ing you unsolicited email messages from that address. "
        '
        'frmBlocked
        '
        Me.AutoScale = False
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.BackColor = System.Drawing.Color.FromArgb(CType(204, Byte), CType(204, Byte), CType(204, Byte))
        Me.BackgroundImage = CType(resources.GetObject("$this.BackgroundImage"), System.Drawing.Image)
        Me.ClientSize = New System.Drawing.Size(720, 352)
        Me.Controls.Add(Me.pnlSafeListInfo)
        Me.Controls.Add(Me.cmdRemoveAllBlack)
        Me.Controls.Add(Me.cmdRemoveBlack)
        Me.Controls.Add(Me.cmdEditBlack)
        Me.Controls.Add(Me.cmdAddBlack)
        Me.Controls.Add(Me.lstBlackList)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Name = "frmBlocked"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "Blocked"
        Me.pnlSafeListInfo.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

#End Region

End Class
