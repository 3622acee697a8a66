''' <summary>
''' Settings form that shows four checkbox options and a secondary email list, all kept as strings
''' through getRegSetting and saveRegSetting. On load, the form reads each option into its checkbox
''' and rebuilds the list box from storage. Save writes each checkbox back as "True" or "False". Add
''' and remove edit the single "^"-delimited list string and the list box together, so the two stay
''' in step. Exceptions in each handler are caught and passed to DebugWriter, and the user sees no
''' error.
''' </summary>
Public Class frmConfig
    Inherits System.Windows.Forms.Form
    Public frmMain As frmMain


#Region " Windows Form Designer generated code "

    ''' <summary>
    ''' Every option is written each time, so a stored value is always exactly "True" or "False"
    ''' after the first save.
    ''' </summary>
    Private Sub cmdSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSave.Click
        Try


            If chkAttemptUnsub.Checked = True Then
                saveRegSetting("AutoOptOut", "True")
            Else
                saveRegSetting("AutoOptOut", "False")
            End If

            If chkOnlyAccept.Checked Then
                saveRegSetting("OnlyConfiguredEmail", "True")
            Else
                saveRegSetting("OnlyConfiguredEmail", "False")
            End If


            If chkOnlySafeSenders.Checked = True Then
                saveRegSetting("SafeSendersOnly", "True")
            Else
                saveRegSetting("SafeSendersOnly", "False")

            End If

            If chkNotify.Checked = True Then
                saveRegSetting("AlertNewSpamFound", "True")
            Else
                saveRegSetting("AlertNewSpamFound", "False")

            End If
        Catch ex As Exception
            DebugWriter("Error frmConfig_cmdSave_Click", ex.ToString)
        End Try

    End Sub

    Private Sub cmdClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try

            Me.Close()
        Catch ex As Exception
            DebugWriter("Error frmConfgi_cmdClose_Click", ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Each setting has its own default when it has never been stored; see the comparisons below.
    ''' </summary>
    Private Sub frmConfig_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try

            ' An alpha of 0 makes each control's background fully transparent, so the form's
            ' background shows behind these labels, panels and checkboxes.
            lblEmail.BackColor = Color.FromArgb(0, lblEmail.BackColor)
            lblsettings.BackColor = Color.FromArgb(0, lblsettings.BackColor)
            pnlUnsubSettings.BackColor = Color.FromArgb(0, pnlUnsubSettings.BackColor)
            pnlEmail.BackColor = Color.FromArgb(0, pnlEmail.BackColor)
            lblConfigure.BackColor = Color.FromArgb(0, lblConfigure.BackColor)
            chkOnlyAccept.BackColor = Color.FromArgb(0, chkOnlyAccept.BackColor)
            chkNotify.BackColor = Color.FromArgb(0, chkNotify.BackColor)
            chkOnlySafeSenders.BackColor = Color.FromArgb(0, chkOnlySafeSenders.BackColor)
            chkAttemptUnsub.BackColor = Color.FromArgb(0, chkAttemptUnsub.BackColor)

            lblEmailAddress.Text = getRegSetting("EmailAddress")

            ' Any stored value except exactly "False" checks this box, including an unset one, so
            ' it starts checked. AlertNewSpamFound below behaves the same way.
            If getRegSetting("AutoOptOut") <> "False" Then
                chkAttemptUnsub.Checked = True
            Else
                chkAttemptUnsub.Checked = False
            End If


            ' This setting and OnlyConfiguredEmail need exactly "True", so an unset value leaves
            ' them unchecked.
            If getRegSetting("SafeSendersOnly") = "True" Then
                chkOnlySafeSenders.Checked = True
            Else
                chkOnlySafeSenders.Checked = False

            End If

            If getRegSetting("OnlyConfiguredEmail") = "True" Then
                chkOnlyAccept.Checked = True
            Else
                chkOnlyAccept.Checked = False
            End If

            If getRegSetting("AlertNewSpamFound") = "False" Then
                chkNotify.Checked = False
            Else
                chkNotify.Checked = True
            End If

            ' The list box is filled from the stored string on every load.
            loadSecondaryList()

            Me.frmMain = Me.frmMain


        Catch ex As Exception
            DebugWriter("Error frmConfig_Load", ex.ToString)
        End Try

    End Sub

#End Region

    Private Sub cmdAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAdd.Click
        Dim frm As New frmAddEditWhitelist
        Try
            Dim strNew As String

            ' The dialog is modal, so strEmail is read only after the user closes it; an empty
            ' value is treated as cancelled.
            frm.ShowDialog()

            ' FindStringExact ignores case, so an address differing only in case from a listed one
            ' is not added.
            If frm.strEmail <> "" And lstSecondary.FindStringExact(frm.strEmail) = -1 Then
                strNew = getRegSetting("SeconaryEmailList")

                If strNew = "" Then
                    strNew = frm.strEmail
                Else
                    ' Entries are joined with "^"; for example, stored "a@x" plus "b@y" becomes
                    ' "a@x^b@y".
                    strNew = strNew & "^" & frm.strEmail
                End If

                saveRegSetting("SeconaryEmailList", strNew)
                lstSecondary.Items.Add(frm.strEmail)
                lstSecondary.Refresh()
            End If
            frm.Dispose()


        Catch ex As Exception
            frm.Close()
            DebugWriter("Error frmConfig_cmdAdd_Click", ex.ToString)
        End Try
    End Sub

    Private Sub cmdRemove_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdRemove.Click
        Try
            ' Stops here when no item is selected, so SelectedIndex below is valid.
            If lstSecondary.SelectedItem = "" Then
                MsgBox("Please select an item to remove")
                Exit Sub
            End If


            Dim strOld As String
            strOld = getRegSetting("SeconaryEmailList")
            ' With no "^", the stored list holds at most one entry, so removing the selected item
            ' clears it.
            If InStr(strOld, "^") Then

                ' Wrapped in "^" so only the whole entry matches, not the end of another one.
                strOld = Replace("^" & strOld & "^", "^" & lstSecondary.SelectedItem & "^", "^", , 1)
                ' Strips the added outer "^" characters. For example, removing "b" from "a^b^c"
                ' goes "^a^b^c^" to "^a^c^" to "a^c". The replace count of 1 removes only the
                ' first match.
                strOld = Mid(strOld, 2, Len(strOld) - 2)

                saveRegSetting("SeconaryEmailList", strOld)
            Else
                saveRegSetting("SeconaryEmailList", "")
            End If

            ' Removes the item by index after storage is updated, so the list box matches the
            ' saved string.
            lstSecondary.Items.RemoveAt(lstSecondary.SelectedIndex)
            lstSecondary.Refresh()

        Catch ex As Exception
            DebugWriter("Error frmConfigt_cmdRemove", ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Rebuilds the list box from storage; cmdAdd_Click and cmdRemove_Click keep the two in step
    ''' without calling this.
    ''' </summary>
    Public Sub loadSecondaryList()
        Try
            lstSecondary.Items.Clear()

            Dim strEmails As String
            Dim strArr() As String
            Dim iLoop As Integer
            strEmails = getRegSetting("SeconaryEmailList")

            If strEmails <> "" Then
                ' Splitting on "^" gives one list item per stored entry, in stored order.
                strArr = strEmails.Split(CChar("^"))
                For iLoop = 0 To strArr.Length - 1
                    lstSecondary.Items.Add(strArr(iLoop))
                Next
            End If

            lstSecondary.Refresh()

        Catch ex As Exception
            DebugWriter("Error frmConfig_loadSecondary", ex.ToString)
        End Try

    End Sub



End Class
