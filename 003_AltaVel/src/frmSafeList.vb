' Keeps a list of email addresses in lstWhiteList and stores it in the registry setting
' "WhiteList" as one string, with the entries joined by "^". The add, edit, remove and remove-all
' handlers each read that string with getRegSetting, change it, and write it back with
' saveRegSetting. Each handler then makes the same change to the list box, so the list and the
' stored string stay in the same order. loadWhiteList rebuilds the list box from the setting when
' the form loads. Exceptions are written to DebugWriter and are not shown to the user.
Imports System.Windows.Forms
Imports AltaVel.modFunctions

Public Class frmSafeList
	Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    Private Sub cmdAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAdd.Click
        Dim frmAddEditWL As New frmAddEditWhitelist
        Dim strWhiteList As String
        Dim strToWhiteList As String
        Try
            ' ShowDialog blocks until the dialog closes, so strEmail holds the address the user
            ' entered when it is read below.
            frmAddEditWL.ShowDialog()
            ' Runs only when the dialog returned an address and no list item already is it, ignoring
            ' case. FindStringExact returns -1 when nothing matches.
            If frmAddEditWL.strEmail <> "" And lstWhiteList.FindStringExact(frmAddEditWL.strEmail) = -1 Then
                ' save white list to the registry
                strWhiteList = getRegSetting("WhiteList")
                ' A new entry is added at the end of the stored string: "" with "a" added gives
                ' "a", and "a^b" with "c" added gives "a^b^c".
                If strWhiteList = "" Then
                    strToWhiteList = frmAddEditWL.strEmail
                Else
                    strToWhiteList = strWhiteList & "^" & frmAddEditWL.strEmail
                End If
                saveRegSetting("WhiteList", strToWhiteList)

                lstWhiteList.Items.Add(frmAddEditWL.strEmail)
                lstWhiteList.Refresh()
            End If
            frmAddEditWL.Dispose()
        Catch myException As Exception
            DebugWriter("Error frmSafeList_cmdAdd", myException.ToString)
        End Try

    End Sub
    Private Sub cmdEdit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdEdit.Click
        Dim frmAddEditWL As New frmAddEditWhitelist
        Dim strWhiteList As String
        Dim strEmailItem As String

        Try
            If lstWhiteList.SelectedIndex = -1 Then
                MsgBox("Please select an item to edit")
            Else
                ' Update Settings
                strWhiteList = getRegSetting("WhiteList")
                strEmailItem = lstWhiteList.SelectedItem
                ' Setting strEmail before ShowDialog passes the selected entry to the dialog, so
                ' the code can compare it with what comes back.
                frmAddEditWL.strEmail = strEmailItem
                frmAddEditWL.ShowDialog()
                ' Rewrites only when the address was changed, is not empty and is not already
                ' listed.
                If frmAddEditWL.strEmail <> strEmailItem And frmAddEditWL.strEmail <> "" And lstWhiteList.FindStringExact(frmAddEditWL.strEmail) = -1 Then
                    ' Wrapped in "^" so only the whole entry matches, not a part of another one.
                    strWhiteList = Replace("^" & strWhiteList & "^", "^" & strEmailItem & "^", "^" & frmAddEditWL.strEmail & "^", , 1)
                    ' Replace's count of 1 changes only the first whole match. Mid then removes
                    ' the wrapping "^" at each end, so "^a^x^c^" becomes "a^x^c".
                    strWhiteList = Mid(strWhiteList, 2, Len(strWhiteList) - 2)
                    saveRegSetting("WhiteList", strWhiteList)

                    ' Update ListBox
                    lstWhiteList.Items(lstWhiteList.SelectedIndex) = frmAddEditWL.strEmail
                    lstWhiteList.Refresh()

                End If
                frmAddEditWL.Dispose()
            End If
        Catch myException As Exception
            DebugWriter("Error frmSafeList_cmdEdit", myException.ToString)
        End Try


    End Sub
    Private Sub cmdRemove_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdRemove.Click
        Dim strWhiteList As String
        Try
            If lstWhiteList.SelectedIndex = -1 Then
                MsgBox("Please select an item to remove")
            Else
                ' Update Settings
                strWhiteList = getRegSetting("WhiteList")
                ' InStr returns 0 when there is no "^", which counts as False. In that case the
                ' setting holds at most one entry, and the Else branch clears the setting.
                If InStr(strWhiteList, "^") Then
                    ' Wrapped in "^" so only the whole entry matches wherever it sits. From
                    ' "a^b^c", removing "b" leaves "a^c" and removing "c" leaves "a^b".
                    strWhiteList = Replace("^" & strWhiteList & "^", "^" & lstWhiteList.SelectedItem & "^", "^", , 1)
                    ' This removes the wrapping "^" that Replace left at each end, giving the
                    ' stored form back.
                    strWhiteList = Mid(strWhiteList, 2, Len(strWhiteList) - 2)
                    saveRegSetting("WhiteList", strWhiteList)
                Else
                    ' With only one stored entry, removing the selected item leaves an empty list,
                    ' so the setting is cleared instead of edited.
                    saveRegSetting("WhiteList", "")
                End If

                ' Update ListBox
                lstWhiteList.Items.RemoveAt(lstWhiteList.SelectedIndex)
                lstWhiteList.Refresh()
            End If
        Catch myException As Exception
            DebugWriter("Error frmSafeList_cmdRemove", myException.ToString)
        End Try


    End Sub
    Private Sub cmdRemoveAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdRemoveAll.Click
        Try
            ' Only Yes clears the list; No and Cancel both leave the list and the setting
            ' unchanged.
            If MsgBox("Are you sure you want to remove all entries from your SafeList?", MsgBoxStyle.YesNoCancel) = MsgBoxResult.Yes Then
                saveRegSetting("WhiteList", "")
                lstWhiteList.Items.Clear()
                lstWhiteList.Refresh()
            End If
        Catch myException As Exception
            DebugWriter("Error frmSafeList_cmdRemoveAll", myException.ToString)
        End Try

    End Sub

    Private Sub frmSafeList_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            loadWhiteList()
        Catch myException As Exception
            DebugWriter("Error frmSafeList_Load", myException.ToString)
        End Try

    End Sub

    Public Sub loadWhiteList()
        Dim intItem As Integer
        Dim strWhiteList As String
        Dim strArrayWhite() As String
        Try
            ' The list is cleared first so that calling this method again does not add the entries
            ' a second time.
            lstWhiteList.Items.Clear()

            strWhiteList = getRegSetting("WhiteList")

            ' An empty setting is skipped because splitting "" would give one empty string, and
            ' that would appear in the list as a blank item.
            If strWhiteList <> "" Then
                ' The split order is the stored order, so each list index matches the position of
                ' its entry in the setting.
                strArrayWhite = strWhiteList.Split("^")
                For intItem = 0 To strArrayWhite.Length - 1
                    lstWhiteList.Items.Add(strArrayWhite(intItem))
                Next
            End If
            lstWhiteList.Refresh()
        Catch myException As Exception
            DebugWriter("Error frmSafeList_loadWhiteList", myException.ToString)
        End Try

    End Sub


#End Region

End Class
