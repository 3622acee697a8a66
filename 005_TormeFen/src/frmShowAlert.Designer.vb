Option Strict On
Option Explicit On 
Partial Public Class frmShowAlert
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
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents objAlert As CDI.AlertPOP.PopupWindow
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.objAlert = New CDI.AlertPOP.PopupWindow
        '
        'Timer1
        '
        Me.Timer1.Interval = 5000
        '
        'objAlert
        '
        Me.objAlert.BorderColor = System.Drawing.Color.FromArgb(CType(172, Byte), CType(0, Byte), CType(0, Byte))
        Me.objAlert.CloseButton = False
        Me.objAlert.Message = Nothing
        Me.objAlert.MsgBackColor1 = System.Drawing.Color.FromArgb(CType(172, Byte), CType(0, Byte), CType(0, Byte))
        Me.objAlert.MsgBackColor2 = System.Drawing.Color.FromArgb(CType(172, Byte), CType(0, Byte), CType(0, Byte))
        Me.objAlert.MsgCursor = System.Windows.Forms.Cursors.Default
        Me.objAlert.MsgFont = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.objAlert.MsgForeColor = System.Drawing.Color.White
        Me.objAlert.MsgKey = Nothing
        Me.objAlert.TitleBackColor1 = System.Drawing.Color.SkyBlue
        Me.objAlert.TitleBackColor2 = System.Drawing.Color.SkyBlue
        Me.objAlert.TitleCursor = System.Windows.Forms.Cursors.Default
        Me.objAlert.TitleFont = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.objAlert.TitleForeColor = System.Drawing.Color.FromArgb(CType(172, Byte), CType(0, Byte), CType(0, Byte))
        Me.objAlert.TitleKey = Nothing
        Me.objAlert.TitleMessage = Nothing
        Me.objAlert.TopMost = True
        Me.objAlert.WaitTime = 1
        '
        'frmShowAlert
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(104, 0)
        Me.MinimizeBox = False
        Me.Name = "frmShowAlert"
        Me.ShowInTaskbar = False
        Me.Text = "frmShowAlert"
        Me.TopMost = True
        Me.WindowState = System.Windows.Forms.FormWindowState.Minimized

    End Sub

End Class
