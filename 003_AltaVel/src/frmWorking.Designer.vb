<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmWorking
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
    Friend WithEvents lblWorking As System.Windows.Forms.Label

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lblWorking = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'lblWorking
        '
        Me.lblWorking.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblWorking.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblWorking.Name = "lblWorking"
        Me.lblWorking.Text = "Working.  Please wait..."
        Me.lblWorking.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'frmWorking
        '
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(204, Byte), Integer), CType(CType(204, Byte), Integer), CType(CType(204, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(220, 60)
        Me.ControlBox = False
        Me.Controls.Add(Me.lblWorking)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Name = "frmWorking"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "SellaRa"
        Me.TopMost = True
        Me.ResumeLayout(False)

    End Sub
End Class
