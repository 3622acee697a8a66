Partial Class frmProcessing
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
    Friend WithEvents prgBar As System.Windows.Forms.ProgressBar
    Friend WithEvents lblProcessingStatus As System.Windows.Forms.Label
    Friend WithEvents lblMessagesFound As System.Windows.Forms.Label
    Friend WithEvents cmdClose As System.Windows.Forms.Button
    Friend WithEvents picProcessing As System.Windows.Forms.PictureBox
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(frmProcessing))
        Me.prgBar = New System.Windows.Forms.ProgressBar
        Me.lblProcessingStatus = New System.Windows.Forms.Label
        Me.lblMessagesFound = New System.Windows.Forms.Label
        Me.cmdClose = New System.Windows.Forms.Button
        Me.picProcessing = New System.Windows.Forms.PictureBox
        Me.SuspendLayout()
        '
        'prgBar
        '
        Me.prgBar.Location = New System.Drawing.Point(40, 64)
        Me.prgBar.Name = "prgBar"
        Me.prgBar.Size = New System.Drawing.Size(232, 23)
        Me.prgBar.TabIndex = 0
        '
        'lblProcessingStatus
        '
        Me.lblProcessingStatus.Location = New System.Drawing.Point(40, 96)
        Me.lblProcessingStatus.Name = "lblProcessingStatus"
        Me.lblProcessingStatus.Size = New System.Drawing.Size(288, 23)
        Me.lblProcessingStatus.TabIndex = 1
        '
        'lblMessagesFound
        '
        Me.lblMessagesFound.Location = New System.Drawing.Point(40, 120)
        Me.lblMessagesFound.Name = "lblMessagesFound"
        Me.lblMessagesFound.Size = New System.Drawing.Size(288, 23)
        Me.lblMessagesFound.TabIndex = 2
        '
        'cmdClose
        '
        Me.cmdClose.BackColor = System.Drawing.Color.FromArgb(CType(204, Byte), CType(204, Byte), CType(204, Byte))
        Me.cmdClose.Location = New System.Drawing.Point(280, 64)
        Me.cmdClose.Name = "cmdClose"
        Me.cmdClose.TabIndex = 3
        Me.cmdClose.Text = "Cancel"
        '
        'picProcessing
        '
        Me.picProcessing.Image = CType(resources.GetObject("picProcessing.Image"), System.Drawing.Image)
        Me.picProcessing.Location = New System.Drawing.Point(32, 8)
        Me.picProcessing.Name = "picProcessing"
        Me.picProcessing.Size = New System.Drawing.Size(312, 50)
        Me.picProcessing.TabIndex = 4
        Me.picProcessing.TabStop = False
        '
        'frmProcessing
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.BackColor = System.Drawing.Color.FromArgb(CType(204, Byte), CType(204, Byte), CType(204, Byte))
        Me.ClientSize = New System.Drawing.Size(368, 141)
        Me.Controls.Add(Me.picProcessing)
        Me.Controls.Add(Me.cmdClose)
        Me.Controls.Add(Me.lblMessagesFound)
        Me.Controls.Add(Me.lblProcessingStatus)
        Me.Controls.Add(Me.prgBar)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmProcessing"
        Me.ShowInTaskbar = False
        Me.Text = "SellaRa Processing"
        Me.ResumeLayout(False)

    End Sub

End Class
