' Lets the user keep a list of Outlook folders, saved through saveRegSetting under "AutoFolders".
' Load splits that stored string into list items, each showing the folder name with its EntryID in
' Tag. Add opens Outlook's folder picker and appends the chosen folder unless its EntryID is
' already listed. OK joins the items back into one string, saves it and closes. Errors in every
' handler are passed to DebugWriter instead of being raised.
Imports Outlook = Outlook9
Public Class frmFolders

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    ''' <summary>
    ''' Must be set by the caller before Add is clicked, or the call below throws and is only
    ''' logged.
    ''' </summary>
    Public m_olOutlook As Outlook.Application

    Private Sub cmdAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAdd.Click
        Try
            Dim objFolderChoice As Outlook.MAPIFolder
            ' PickFolder returns Nothing when the user cancels the dialog, which the next check
            ' handles.
            objFolderChoice = m_olOutlook.GetNamespace("MAPI").PickFolder
            If IsNothing(objFolderChoice) = False Then
                ' Duplicates are detected by EntryID, not by name, so two folders with the same
                ' name can both be listed.
                If checkForFolder(objFolderChoice.EntryID) = False Then
                    Dim objItem As ListViewItem
                    objItem = lstFolders.Items.Add(objFolderChoice.Name)
                    objItem.Tag = objFolderChoice.EntryID
                    lstFolders.Refresh()
                End If
            End If
        Catch ex As Exception
            DebugWriter("Error frmFolders_cmdAdd", ex.ToString)
        End Try

    End Sub

    Private Sub cmdRemove_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdRemove.Click
        Try
            Dim objItem As System.Windows.Forms.ListViewItem
            ' With nothing selected, Item(0) throws and the click is only logged; with several
            ' selected, only the first is removed.
            objItem = lstFolders.SelectedItems.Item(0)
            objItem.Remove()
            lstFolders.Refresh()
        Catch ex As Exception
            DebugWriter("Error frmFolders_cmdRemove", ex.ToString)
        End Try

    End Sub

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Try
            Dim objLVI As ListViewItem
            Dim strAllFolders$ = ""
            For Each objLVI In lstFolders.Items
                If strAllFolders = "" Then
                    ' For example, Inbox with ID A and Sent with ID B become "Inbox^A~Sent^B".
                    strAllFolders = objLVI.Text & "^" & objLVI.Tag
                Else
                    strAllFolders = strAllFolders & "~" & objLVI.Text & "^" & objLVI.Tag
                End If
            Next

            saveRegSetting("AutoFolders", strAllFolders)
            Me.Close()
        Catch ex As Exception
            DebugWriter("Error frmFolders_cmdOK", ex.ToString)
        End Try

    End Sub

    Private Sub frmFolders_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Dim strAllFolders$ = getRegSetting("AutoFolders")
            If strAllFolders <> "" Then
                Dim i As Integer
                Dim strFolders$()
                Dim strFolder$()
                ' Reverses the format built in cmdOK_Click: "~" separates entries and "^"
                ' separates name from EntryID.
                strFolders = strAllFolders.Split("~"c)
                For i = 0 To strFolders.Length - 1
                    strFolder = strFolders(i).Split("^"c)
                    Dim objItem As ListViewItem

                    objItem = lstFolders.Items.Add(strFolder(0))
                    objItem.Tag = strFolder(1)
                Next i
            End If
        Catch ex As Exception
            DebugWriter("Error frmFolders_Load", ex.ToString)
        End Try

    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Try
            Me.Close()
        Catch ex As Exception
            DebugWriter("Error frmFolders_cmdCancel", ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Returns True on the first matching Tag; otherwise, or after a logged exception, the function
    ''' ends without a Return and gives False.
    ''' </summary>
    Public Function checkForFolder(ByVal strEntryID$) As Boolean
        Try
            Dim objLVI As ListViewItem
            For Each objLVI In lstFolders.Items
                If objLVI.Tag = strEntryID Then
                    Return True
                End If
            Next

        Catch ex As Exception
            DebugWriter("Error frmFolders_checkForFolder", ex.ToString)
        End Try

    End Function

End Class
