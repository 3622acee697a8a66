' Settings dialog that loads preference flags and a chosen spam folder from named registry
' settings when shown, lets the user edit them, and writes them back on OK. Load and save mirror
' each other: each checkbox maps to one setting, mostly stored as "True"/"False", with ShowStats
' stored as "0"/"1" and HideReportMessage stored as the inverse of its checkbox. The spam folder
' is held as its display name in the text box and its Outlook EntryID in the box's Tag, joined by
' a caret when saved. The opener must assign objOutlook before the folder picker, folders window
' or import window is used, since each of them uses or hands on that object.
Imports Outlook = Outlook9

Public Class frmConfig
    ''' <summary>
    ''' Supplied by the opener and never created here; it is only passed to child forms or used for
    ''' the MAPI folder picker.
    ''' </summary>
    Public objOutlook As Outlook.Application

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
    End Sub

    '---------------------------------------
    ' Load the Form
    '---------------------------------------
    Private Sub frmConfig_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' An exception stops loading at the failing setting, so later controls keep their designer
        ' defaults and the error is only logged.
        Try
            ' ### Tweak the Checkboxes so they have transparent backgrounds...
            chkShowStats.BackColor = Color.FromArgb(0, chkShowStats.BackColor)
            chkAutoRead.BackColor = Color.FromArgb(0, chkAutoRead.BackColor)
            chkAutoCheck.BackColor = Color.FromArgb(0, chkAutoCheck.BackColor)
            chkDisplayReportConfirm.BackColor = Color.FromArgb(0, chkDisplayReportConfirm.BackColor)
            chkAlertNewSpam.BackColor = Color.FromArgb(0, chkAlertNewSpam.BackColor)
            chkMoveToFolder.BackColor = Color.FromArgb(0, chkMoveToFolder.BackColor)
            lblImport.BackColor = Color.FromArgb(0, lblImport.BackColor)
            lnkLaunch.BackColor = Color.FromArgb(0, lnkLaunch.BackColor)
            lblConfiguration.BackColor = Color.FromArgb(0, lblConfiguration.BackColor)

            ' ### Set the Registry Setting ( Show Detailed Statistics ) ###
            If getRegSetting("ShowStats") = "0" Then
                chkShowStats.Checked = False
            Else
                chkShowStats.Checked = True
            End If

            ' ### Set the Registry Setting ( AutoRead ) ###
            If getRegSetting("AutoRead") = "False" Then
                chkAutoRead.Checked = False
            Else
                chkAutoRead.Checked = True
            End If

            ' ### Set the Registry Setting ( AutoCheck ) ###
            If getRegSetting("AutoCheck") = "False" Then
                chkAutoCheck.Checked = False
            Else
                chkAutoCheck.Checked = True
            End If

            ' ### Set the Registry Setting ( HideReportMessage ) ###
            If getRegSetting("HideReportMessage") = "True" Then
                chkDisplayReportConfirm.Checked = False
            Else
                chkDisplayReportConfirm.Checked = True
            End If

            ' ### Set the Registry Setting ( AlertNewSpamFound ) ###
            If getRegSetting("AlertNewSpamFound") = "False" Then
                chkAlertNewSpam.Checked = False
            Else
                chkAlertNewSpam.Checked = True
            End If

            ' ### Set the Registry Setting ( SpamFolder ) ###
            ' ### Also retreieve the Folder EntryID and store that ###
            ' ### in the tag field ###
            Dim strFolder, arrFolder() As String
            strFolder = getRegSetting("SpamFolder")
            If Not strFolder = "" Then
                ' The stored form is name^EntryID, so for a folder named Junk with EntryID 00AB
                ' the value "Junk^00AB" splits into Junk for the text and 00AB for the Tag; a
                ' value without a caret has no second element, which throws and is logged by the
                ' catch.
                arrFolder = strFolder.Split("^"c)
                txtSpamFolder.Text = arrFolder(0)
                txtSpamFolder.Tag = arrFolder(1)
            End If

            If getRegSetting("MoveToSpamFolder") = "False" Then
                chkMoveToFolder.Checked = False
            Else
                chkMoveToFolder.Checked = True
            End If
        Catch ex As Exception
            DebugWriter("Error frmConfig_Load", ex.ToString)
        End Try
    End Sub

    '---------------------------------------
    ' Save the settings and close form
    '---------------------------------------
    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        ' Settings are written one at a time, so an exception part way through leaves earlier ones
        ' saved, later ones untouched and the form still open.
        Try
            If chkShowStats.Checked = False Then
                saveRegSetting("ShowStats", "0")
            Else
                saveRegSetting("ShowStats", "1")
            End If
            If chkAutoRead.Checked = True Then
                saveRegSetting("AutoRead", "True")
            Else
                saveRegSetting("AutoRead", "False")
            End If
            If chkAutoCheck.Checked = True Then
                saveRegSetting("AutoCheck", "True")
            Else
                saveRegSetting("AutoCheck", "False")
            End If
            If chkDisplayReportConfirm.Checked = True Then
                ' Inverted to mirror the load: checking "display confirmation" saves
                ' HideReportMessage as "False".
                saveRegSetting("HideReportMessage", "False")
            Else
                saveRegSetting("HideReportMessage", "True")
            End If
            If chkAlertNewSpam.Checked = True Then
                saveRegSetting("AlertNewSpamFound", "True")
            Else
                saveRegSetting("AlertNewSpamFound", "False")
            End If
            ' An empty folder box skips the write, so a previously stored SpamFolder stays in
            ' place rather than being cleared.
            If Not txtSpamFolder.Text = "" Then
                ' Tag holds the EntryID set by the load or by the picker, and this concatenation
                ' rebuilds the name^EntryID form that the load splits.
                saveRegSetting("SpamFolder", txtSpamFolder.Text & "^" & txtSpamFolder.Tag)
            End If
            If chkMoveToFolder.Checked = False Then
                saveRegSetting("MoveToSpamFolder", "False")
            Else
                saveRegSetting("MoveToSpamFolder", "True")
            End If
            Me.Close()
        Catch ex As Exception
            DebugWriter("Error frmConfig_cmdClose", ex.ToString)
        End Try
    End Sub

    '---------------------------------------
    ' Open the registration page
    '---------------------------------------
    Private Sub lnkMemberStatus_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            System.Diagnostics.Process.Start("http://www.vendor.example/register")
        Catch ex As Exception
            DebugWriter("Error frmConfig_lnkMemberStatus", ex.ToString)
        End Try
    End Sub

    '---------------------------------------
    ' Display the Folders dialog/launcher
    '---------------------------------------
    Private Sub cmdFolders_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdFolders.Click
        Try
            ' Shown modelessly with the same Outlook object, so this dialog stays usable while the
            ' folders window is open.
            Dim frmFolders As New frmFolders
            frmFolders.m_olOutlook = objOutlook
            frmFolders.Show()
        Catch ex As Exception
            DebugWriter("Error frmConfig_cmdFolders", ex.ToString)
        End Try
    End Sub

    '---------------------------------------
    ' Attempt to select a Spam Folder
    '---------------------------------------
    Private Sub cmdSelectSpamFolder_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSelectSpamFolder.Click
        Try
            ' PickFolder shows Outlook's folder chooser and returns Nothing if the user cancels,
            ' in which case the current text and Tag are left as they were.
            Dim olFolder As Outlook.MAPIFolder = objOutlook.GetNamespace("MAPI").PickFolder
            Dim litems As ListViewItem
            If IsNothing(olFolder) Then
            Else
                ' The name is only for display; the EntryID in Tag is what identifies the folder
                ' once saved.
                txtSpamFolder.Text = olFolder.Name
                txtSpamFolder.Tag = olFolder.EntryID
            End If
        Catch ex As Exception
            DebugWriter("Error frmConfig_cmdSelectSpamFolder", ex.ToString)
        End Try
    End Sub

    '---------------------------------------
    ' Import Contacts
    '---------------------------------------
    Private Sub cmdImport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdImport.Click
        Try
            Dim frmRegisterOptions As New frmRegisterOptions
            frmRegisterOptions.objOutlook = objOutlook
            ' Shown modally, so this handler waits until it closes; a form closed after ShowDialog
            ' is hidden rather than disposed, hence the explicit Dispose.
            frmRegisterOptions.ShowDialog()
            frmRegisterOptions.Dispose()
        Catch ex As Exception
            DebugWriter("Error frmConfig_cmdRemoveAllBlack", ex.ToString)
        End Try
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        ' Closes without saving; nothing has been written since load, so the stored settings stay
        ' unchanged.
        Me.Close()
    End Sub

    Private Sub lnkLaunch_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkLaunch.LinkClicked
        showControlPanel("ShowMain")
    End Sub
End Class
