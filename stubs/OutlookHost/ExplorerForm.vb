' Stand-in for Outlook's explorer window: shows the command bars the add-ins built on the
' explorer (redrawn when they change; a click on a button runs it) and the current folder.
Imports System
Imports System.Drawing
Imports System.Windows.Forms

Public Class ExplorerForm
    Inherits Form

    Private ReadOnly m_explorer As Outlook9.ExplorerClass
    Private ReadOnly m_bars As New Panel()
    Private ReadOnly m_folder As New Label()
    Private ReadOnly m_timer As New Timer()
    Private m_drawn As Integer = -1

    Public Sub New(ByVal explorer As Outlook9.ExplorerClass)
        m_explorer = explorer
        Text = "OutlookHost"
        ClientSize = New Size(900, 240)
        m_bars.Dock = DockStyle.Top
        m_bars.AutoSize = True
        m_folder.Dock = DockStyle.Fill
        m_folder.Padding = New Padding(8)
        Controls.Add(m_folder)
        Controls.Add(m_bars)
        ShowFolder()
        m_timer.Interval = 250
        AddHandler m_timer.Tick, AddressOf Redraw
        m_timer.Start()
    End Sub

    Public Sub ShowFolder()
        Text = m_explorer.Caption
        m_folder.Text = "Folder: " & m_explorer.CurrentFolder.FolderPath & Environment.NewLine & "Selected: " & m_explorer.Selection.Count
    End Sub

    Private Sub Redraw(ByVal sender As Object, ByVal e As EventArgs)
        Dim changes As Integer = Office9.CommandBars.Changes
        If changes = m_drawn Then Return
        m_drawn = changes
        m_bars.SuspendLayout()
        m_bars.Controls.Clear()
        For Each bar As Office9.CommandBar In m_explorer.CommandBars
            If Not bar.Visible Then Continue For
            Dim strip As New ToolStrip()
            strip.Dock = DockStyle.Top
            strip.Name = bar.Name
            For Each c As Office9.CommandBarControl In bar.Controls
                strip.Items.Add(Item(c, False))
            Next
            m_bars.Controls.Add(strip)
        Next
        m_bars.ResumeLayout()
    End Sub

    Private Function Item(ByVal c As Office9.CommandBarControl, ByVal inMenu As Boolean) As ToolStripItem
        Dim result As ToolStripItem
        If TypeOf c Is Office9.CommandBarPopup Then
            Dim popup As New ToolStripDropDownButton(c.Caption)
            For Each inner As Office9.CommandBarControl In DirectCast(c, Office9.CommandBarPopup).Controls
                popup.DropDownItems.Add(Item(inner, True))
            Next
            result = popup
        Else
            ' Every control other than a popup becomes a plain button or menu item whose click
            ' runs Execute, so a combo box would show here as a button, unlike Office, which draws
            ' it as a drop-down list.
            If inMenu Then result = New ToolStripMenuItem(c.Caption) Else result = New ToolStripButton(c.Caption)
            AddHandler result.Click, Sub(s As Object, e As EventArgs) c.Execute()
        End If
        result.Enabled = c.Enabled
        result.Available = c.Visible
        Return result
    End Function
End Class
