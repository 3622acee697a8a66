''' <summary>
''' Shows and maintains the blocked-address list, which is kept in two places at once: the list box
''' and one setting named BlackList that joins every address with "^". Load splits the setting into
''' the list box. Add, edit, remove and remove-all each change the setting first and then mirror
''' that change in the list box. Add and edit reuse frmAddEditWhitelist as the input dialog and read
''' its strEmail after it closes. Duplicate checks are made against the list box, not against the
''' setting.
''' </summary>
Public Class frmBlocked

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    Private Sub cmdAddBlack_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAddBlack.Click
        Dim frmAddEditWhiteList As New frmAddEditWhitelist

        Try
            frmAddEditWhiteList.ShowDialog()
            ' Cancel leaves strEmail as Nothing, which compares equal to "", so nothing is
            ' saved. FindStringExact matches a whole entry, ignoring case.
            If frmAddEditWhiteList.strEmail <> "" And Me.lstBlackList.FindStringExact(frmAddEditWhiteList.strEmail) = -1 Then
                ' A new entry goes on the end. The separator is added only when the setting
                ' already holds something, so a one-entry list never starts with "^".
                Dim strBlackList As String = getRegSetting("BlackList")
                If strBlackList = "" Then
                    strBlackList = frmAddEditWhiteList.strEmail
                Else
                    strBlackList = strBlackList & "^" & frmAddEditWhiteList.strEmail
                End If
                saveRegSetting("BlackList", strBlackList)
                Me.lstBlackList.Items.Add(frmAddEditWhiteList.strEmail)
                Me.lstBlackList.Refresh()
            End If
            frmAddEditWhiteList.Dispose()
        Catch ex As Exception
            DebugWriter("Error frmBlocked_cmdAddBlackList", ex.ToString())
        End Try

    End Sub

    Private Sub cmdEditBlack_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdEditBlack.Click
        Dim frmAddEditWhiteList As New frmAddEditWhitelist
        Dim strBlackList As String, strBlackListItem As String

        Try
            If Me.lstBlackList.SelectedIndex = -1 Then
                MsgBox("Please select an item to edit")
            Else
                ' The setting is read before the dialog opens, and the replace below works on this
                ' copy.
                strBlackList = getRegSetting("BlackList")
                strBlackListItem = lstBlackList.SelectedItem()
                frmAddEditWhiteList.strEmail = strBlackListItem
                frmAddEditWhiteList.ShowDialog()
                ' Cancel leaves strEmail equal to the old item, so nothing is saved; nor is an empty
                ' address.
                If frmAddEditWhiteList.strEmail <> strBlackListItem And frmAddEditWhiteList.strEmail <> "" And lstBlackList.FindStringExact(frmAddEditWhiteList.strEmail) = -1 Then
                    ' Wrapped in "^" so only the whole entry matches, not a part of another one.
                    strBlackList = Replace("^" & strBlackList & "^", "^" & strBlackListItem & "^", "^" & frmAddEditWhiteList.strEmail & "^", , 1)
                    ' This strips the two wrapping carets again. With "a^b", editing b to x gives
                    ' "^a^x^" and then "a^x".
                    strBlackList = Mid(strBlackList, 2, Len(strBlackList) - 2)
                    saveRegSetting("BlackList", strBlackList)

                    ' The modal dialog leaves the selection unchanged, so this overwrites the same
                    ' entry that was just replaced in the setting.
                    Me.lstBlackList.Items(Me.lstBlackList.SelectedIndex) = frmAddEditWhiteList.strEmail
                    Me.lstBlackList.Refresh()
                End If
                frmAddEditWhiteList.Dispose()
            End If

        Catch ex As Exception
            DebugWriter("Error frmBlocked_cmdEditBlack", ex.ToString())
        End Try

    End Sub

    Private Sub cmdRemoveBlack_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdRemoveBlack.Click
        Try
            If Me.lstBlackList.SelectedIndex = -1 Then
                MsgBox("Please select an item to remove")
            Else
                Dim strBlackList As String = getRegSetting("BlackList")
                ' With no separator, the setting holds only the selected entry, so it is cleared
                ' outright rather than searched.
                If InStr(strBlackList, "^") <> 0 Then
                    ' Wrapped in "^" so only the whole entry matches wherever it sits. With
                    ' "a^b^c", removing "b" matches "^b^" and gives "a^c"; removing "c" gives "a^b".
                    strBlackList = Replace("^" & strBlackList & "^", "^" & lstBlackList.SelectedItem & "^", "^", , 1)
                    strBlackList = Mid(strBlackList, 2, Len(strBlackList) - 2)
                    saveRegSetting("BlackList", strBlackList)
                Else
                    saveRegSetting("BlackList", "")
                End If

                ' The list box entry is removed only after the setting has been saved.
                Me.lstBlackList.Items.RemoveAt(Me.lstBlackList.SelectedIndex)
                Me.lstBlackList.Refresh()
            End If
        Catch ex As Exception
            DebugWriter("Error frmBlocked_cmdRemoveBlack", ex.ToString())
        End Try
    End Sub

    Private Sub cmdRemoveAllBlack_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdRemoveAllBlack.Click
        Try
            ' Only Yes clears the list. No and Cancel both leave the list box and the setting
            ' unchanged.
            Dim msgBoxRes As MsgBoxResult = MsgBox("Are you sure you want to remove all entries from your Blocked List?", MsgBoxStyle.YesNoCancel)
            If msgBoxRes = MsgBoxResult.Yes Then
                saveRegSetting("BlackList", "")
                Me.lstBlackList.Items.Clear()
                Me.lstBlackList.Refresh()
            End If
        Catch ex As Exception
            DebugWriter("Error frmBlocked_cmdRemoveAllBlack", ex.ToString())
        End Try

    End Sub

    Private Sub frmBlocked_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Dim i As Integer
            Dim strBlackList As String = getRegSetting("BlackList")
            ' An empty setting is skipped because splitting "" yields one empty element, which
            ' would show up as a blank entry.
            If strBlackList <> "" Then
                Dim strBlackListArray As String() = strBlackList.Split("^")
                ' Entries are added in the same order as they are stored in the setting.
                For i = 0 To UBound(strBlackListArray)
                    Me.lstBlackList.Items.Add(strBlackListArray(i))
                Next
            End If
            Me.lstBlackList.Refresh()
        Catch ex As Exception
            DebugWriter("Error frmBlocked_Load", ex.ToString())
        End Try
    End Sub
End Class
