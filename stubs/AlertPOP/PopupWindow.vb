' Stand-in for CDI.AlertPOP.PopupWindow, a third-party popup component no registry serves.
' Only what frmShowAlert sets and calls: Show opens a small borderless top-most window with the
' title, the image and the message, which closes after WaitTime seconds or on a click and then
' raises Closed.
Imports System.ComponentModel

Public Class PopupWindow
    Inherits Component

    Public Event Closed As EventHandler

    Public Property BorderColor As Color = Color.Black
    Public Property CloseButton As Boolean
    Public Property Message As String
    Public Property MsgBackColor1 As Color = SystemColors.Info
    Public Property MsgBackColor2 As Color = SystemColors.Info
    Public Property MsgCursor As Cursor = Cursors.Default
    Public Property MsgFont As Font = SystemFonts.DefaultFont
    Public Property MsgForeColor As Color = SystemColors.InfoText
    Public Property MsgImage As Image
    Public Property MsgKey As String
    Public Property TitleBackColor1 As Color = SystemColors.ActiveCaption
    Public Property TitleBackColor2 As Color = SystemColors.ActiveCaption
    Public Property TitleCursor As Cursor = Cursors.Default
    Public Property TitleFont As Font = SystemFonts.DefaultFont
    Public Property TitleForeColor As Color = SystemColors.ActiveCaptionText
    Public Property TitleKey As String
    Public Property TitleMessage As String
    Public Property TopMost As Boolean = True
    Public Property WaitTime As Integer = 5

    Private WithEvents frmPopup As Form
    Private WithEvents tmrWait As Timer

    Public Sub Show()
        frmPopup = New Form With {.FormBorderStyle = FormBorderStyle.None, .ShowInTaskbar = False,
            .TopMost = TopMost, .StartPosition = FormStartPosition.Manual, .Size = New Size(200, 100),
            .BackColor = BorderColor, .Padding = New Padding(1)}
        Dim area As Rectangle = Screen.PrimaryScreen.WorkingArea
        frmPopup.Location = New Point(area.Right - frmPopup.Width - 4, area.Bottom - frmPopup.Height - 4)
        Dim lblTitle As New Label With {.Dock = DockStyle.Top, .Height = 18, .Text = TitleMessage,
            .Font = TitleFont, .ForeColor = TitleForeColor, .BackColor = TitleBackColor1, .Cursor = TitleCursor}
        Dim picImage As New PictureBox With {.Dock = DockStyle.Left, .Width = 48, .Image = MsgImage,
            .SizeMode = PictureBoxSizeMode.Zoom, .BackColor = MsgBackColor1, .Cursor = MsgCursor}
        Dim lblMessage As New Label With {.Dock = DockStyle.Fill, .Text = Message, .Font = MsgFont,
            .ForeColor = MsgForeColor, .BackColor = MsgBackColor2, .Cursor = MsgCursor,
            .TextAlign = ContentAlignment.MiddleCenter}
        frmPopup.Controls.Add(lblMessage)
        frmPopup.Controls.Add(picImage)
        frmPopup.Controls.Add(lblTitle)
        For Each ctl As Control In frmPopup.Controls
            AddHandler ctl.Click, AddressOf popup_Click
        Next
        tmrWait = New Timer With {.Interval = Math.Max(WaitTime, 1) * 1000}
        frmPopup.Show()
        tmrWait.Start()
    End Sub

    Private Sub popup_Click(ByVal sender As Object, ByVal e As EventArgs) Handles frmPopup.Click, tmrWait.Tick
        frmPopup.Close()
    End Sub

    Private Sub frmPopup_FormClosed(ByVal sender As Object, ByVal e As FormClosedEventArgs) Handles frmPopup.FormClosed
        tmrWait.Stop()
        tmrWait.Dispose()
        RaiseEvent Closed(Me, EventArgs.Empty)
    End Sub
End Class
