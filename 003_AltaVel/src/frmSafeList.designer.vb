<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSafeList
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents cmdRemoveAll As System.Windows.Forms.Button
    Friend WithEvents cmdRemove As System.Windows.Forms.Button
    Friend WithEvents cmdEdit As System.Windows.Forms.Button
    Friend WithEvents cmdAdd As System.Windows.Forms.Button
    Friend WithEvents lstWhiteList As System.Windows.Forms.ListBox

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Friend WithEvents pnlSafeListInfo As System.Windows.Forms.Panel
    Friend WithEvents lblInfo As System.Windows.Forms.Label
    Friend WithEvents lblHeader As System.Windows.Forms.Label
    Friend WithEvents lblInfo2 As System.Windows.Forms.Label
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(frmSafeList))
        Me.cmdRemoveAll = New System.Windows.Forms.Button
        Me.cmdRemove = New System.Windows.Forms.Button
        Me.cmdEdit = New System.Windows.Forms.Button
        Me.cmdAdd = New System.Windows.Forms.Button
        Me.lstWhiteList = New System.Windows.Forms.ListBox
        Me.pnlSafeListInfo = New System.Windows.Forms.Panel
        Me.lblInfo2 = New System.Windows.Forms.Label
        Me.lblHeader = New System.Windows.Forms.Label
        Me.lblInfo = New System.Windows.Forms.Label
        Me.pnlSafeListInfo.SuspendLayout()
        Me.SuspendLayout()
        '
        'cmdRemoveAll
        '
        Me.cmdRemoveAll.BackColor = System.Drawing.Color.FromArgb(CType(204, Byte), CType(204, Byte), CType(204, Byte))
        Me.cmdRemoveAll.Location = New System.Drawing.Point(287, 308)
        Me.cmdRemoveAll.Name = "cmdRemoveAll"
        Me.cmdRemoveAll.TabIndex = 9
        Me.cmdRemoveAll.Text = "Rem&ove All"
        '
        'cmdRemove
        '
        Me.cmdRemove.BackColor = System.Drawing.Color.FromArgb(CType(204, Byte), CType(204, Byte), CType(204, Byte))
        Me.cmdRemove.Location = New System.Drawing.Point(199, 308)
        Me.cmdRemove.Name = "cmdRemove"
        Me.cmdRemove.TabIndex = 8
        Me.cmdRemove.Text = "&Remove"
        '
        'cmdEdit
        '
        Me.cmdEdit.BackColor = System.Drawing.Color.FromArgb(CType(204, Byte), CType(204, Byte), CType(204, Byte))
        Me.cmdEdit.Location = New System.Drawing.Point(111, 308)
        Me.cmdEdit.Name = "cmdEdit"
        Me.cmdEdit.TabIndex = 7
        Me.cmdEdit.Text = "&Edit"
        '
        'cmdAdd
        '
        Me.cmdAdd.BackColor = System.Drawing.Color.FromArgb(CType(204, Byte), CType(204, Byte), CType(204, Byte))
        Me.cmdAdd.Location = New System.Drawing.Point(23, 308)
        Me.cmdAdd.Name = "cmdAdd"
        Me.cmdAdd.TabIndex = 6
        Me.cmdAdd.Text = "&Add"
        '
        'lstWhiteList
        '
        Me.lstWhiteList.Location = New System.Drawing.Point(23, 20)
        Me.lstWhiteList.Name = "lstWhiteList"
        Me.lstWhiteList.Size = New System.Drawing.Size(450, 277)
        Me.lstWhiteList.TabIndex = 5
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
        Me.pnlSafeListInfo.TabIndex = 48
        '
        'lblInfo2
        '
        Me.lblInfo2.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblInfo2.Location = New System.Drawing.Point(8, 117)
        Me.lblInfo2.Name = "lblInfo2"
        Me.lblInfo2.Size = New System.Drawing.Size(199, 112)
        Me.lblInfo2.TabIndex = 2
        Me.lblInfo2.Text = "Email addresses listed in your SafeList will always be delivered to your inbox. "
        '
        'lblHeader
        '
        Me.lblHeader.Font = New System.Drawing.Font("Tahoma", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblHeader.Location = New System.Drawing.Point(8, 8)
        Me.lblHeader.Name = "lblHeader"
        Me.lblHeader.Size = New System.Drawing.Size(120, 24)
        Me.lblHeader.TabIndex = 1
        Me.lblHeader.Text = "SafeList"
        '
        'lblInfo
        '
        Me.lblInfo.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblInfo.Location = New System.Drawing.Point(8, 40)
        Me.lblInfo.Name = "lblInfo"
        Me.lblInfo.Size = New System.Drawing.Size(199, 71)
        Me.lblInfo.TabIndex = 0
        Me.lblInfo.Text = "By clicking on the SafeList button in your email client toolbar you insure that y" & _
            "ou will receive future message from that address in the future."
        '
        'frmSafeList
        '
        Me.AutoScale = False
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 14)
        Me.BackColor = System.Drawing.Color.FromArgb(CType(204, Byte), CType(204, Byte), CType(204, Byte))
        Me.BackgroundImage = CType(resources.GetObject("$this.BackgroundImage"), System.Drawing.Image)
        Me.ClientSize = New System.Drawing.Size(720, 352)
        Me.Controls.Add(Me.pnlSafeListInfo)
        Me.Controls.Add(Me.cmdRemoveAll)
        Me.Controls.Add(Me.cmdRemove)
        Me.Controls.Add(Me.cmdEdit)
        Me.Controls.Add(Me.cmdAdd)
        Me.Controls.Add(Me.lstWhiteList)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Name = "frmSafeList"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Safe List"
        Me.pnlSafeListInfo.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
End Class
