Option Strict On
Option Explicit On 
Partial Public Class frmSpamReported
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
    Friend WithEvents chkDontShowReportMessage As System.Windows.Forms.CheckBox
    Friend WithEvents lblMessage As System.Windows.Forms.Label
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(frmSpamReported))
        Me.lblMessage = New System.Windows.Forms.Label
        Me.chkDontShowReportMessage = New System.Windows.Forms.CheckBox
        Me.cmdOK = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'lblMessage
        '
        Me.lblMessage.Location = New System.Drawing.Point(72, 32)
        Me.lblMessage.Name = "lblMessage"
        Me.lblMessage.Size = New System.Drawing.Size(232, 32)
        Me.lblMessage.TabIndex = 0
        '
        'chkDontShowReportMessage
        '
        Me.chkDontShowReportMessage.Location = New System.Drawing.Point(80, 72)
        Me.chkDontShowReportMessage.Name = "chkDontShowReportMessage"
        Me.chkDontShowReportMessage.Size = New System.Drawing.Size(192, 24)
        Me.chkDontShowReportMessage.TabIndex = 1
        Me.chkDontShowReportMessage.Text = "Do not show this message again"
        '
        'cmdOK
        '
        Me.cmdOK.BackColor = System.Drawing.SystemColors.Menu
        Me.cmdOK.Location = New System.Drawing.Point(128, 104)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.TabIndex = 2
        Me.cmdOK.Text = "OK"
        '
        'frmSpamReported
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.BackColor = System.Drawing.Color.FromArgb(CType(204, Byte), CType(204, Byte), CType(204, Byte))
        Me.ClientSize = New System.Drawing.Size(336, 133)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.chkDontShowReportMessage)
        Me.Controls.Add(Me.lblMessage)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmSpamReported"
        Me.ShowInTaskbar = False
        Me.Text = "Spam Reported"
        Me.ResumeLayout(False)

    End Sub

End Class
