<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMain
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents cmdOptions As System.Windows.Forms.Button
    Friend WithEvents cmdSafeList As System.Windows.Forms.Button
    Friend WithEvents cmdBlocked As System.Windows.Forms.Button
    Friend WithEvents cmdReports As System.Windows.Forms.Button
    Friend WithEvents pnlPanel As System.Windows.Forms.Panel
    Friend WithEvents lblStatus As System.Windows.Forms.Label

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.cmdOptions = New System.Windows.Forms.Button()
        Me.cmdSafeList = New System.Windows.Forms.Button()
        Me.cmdBlocked = New System.Windows.Forms.Button()
        Me.cmdReports = New System.Windows.Forms.Button()
        Me.pnlPanel = New System.Windows.Forms.Panel()
        Me.lblStatus = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'cmdOptions
        '
        Me.cmdOptions.Location = New System.Drawing.Point(8, 6)
        Me.cmdOptions.Name = "cmdOptions"
        Me.cmdOptions.Size = New System.Drawing.Size(90, 24)
        Me.cmdOptions.TabIndex = 0
        Me.cmdOptions.Text = "Options"
        '
        'cmdSafeList
        '
        Me.cmdSafeList.Location = New System.Drawing.Point(104, 6)
        Me.cmdSafeList.Name = "cmdSafeList"
        Me.cmdSafeList.Size = New System.Drawing.Size(90, 24)
        Me.cmdSafeList.TabIndex = 1
        Me.cmdSafeList.Text = "SafeList"
        '
        'cmdBlocked
        '
        Me.cmdBlocked.Location = New System.Drawing.Point(200, 6)
        Me.cmdBlocked.Name = "cmdBlocked"
        Me.cmdBlocked.Size = New System.Drawing.Size(90, 24)
        Me.cmdBlocked.TabIndex = 2
        Me.cmdBlocked.Text = "Blocked"
        '
        'cmdReports
        '
        Me.cmdReports.Location = New System.Drawing.Point(296, 6)
        Me.cmdReports.Name = "cmdReports"
        Me.cmdReports.Size = New System.Drawing.Size(90, 24)
        Me.cmdReports.TabIndex = 3
        Me.cmdReports.Text = "Reports"
        '
        'pnlPanel
        '
        Me.pnlPanel.Location = New System.Drawing.Point(0, 36)
        Me.pnlPanel.Name = "pnlPanel"
        Me.pnlPanel.Size = New System.Drawing.Size(720, 352)
        Me.pnlPanel.TabIndex = 4
        '
        'lblStatus
        '
        Me.lblStatus.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblStatus.Location = New System.Drawing.Point(8, 392)
        Me.lblStatus.Name = "lblStatus"
        Me.lblStatus.Size = New System.Drawing.Size(704, 18)
        Me.lblStatus.TabIndex = 5
        Me.lblStatus.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'frmMain
        '
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(204, Byte), Integer), CType(CType(204, Byte), Integer), CType(CType(204, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(720, 414)
        Me.Controls.Add(Me.cmdOptions)
        Me.Controls.Add(Me.cmdSafeList)
        Me.Controls.Add(Me.cmdBlocked)
        Me.Controls.Add(Me.cmdReports)
        Me.Controls.Add(Me.pnlPanel)
        Me.Controls.Add(Me.lblStatus)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.Name = "frmMain"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "SellaRa"
        Me.ResumeLayout(False)

    End Sub
End Class
