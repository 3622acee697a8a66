' Imports e-mail addresses into a "^"-separated whitelist kept under the WhiteList setting, first
' from the Outlook Contacts folder and then from Sent Items, and can mail each newly added address
' a notice. cmdNext_Click runs the chosen imports in that order. Each import reads the stored
' list, appends addresses not yet in it, and saves the list only after its loop finishes, so the
' Sent Items pass starts from what the Contacts pass saved. Both loops call DoEvents after every
' item, which lets a Cancel click set bolCancel and make the running import return without saving.
' Failures are caught inside each import, logged, and recorded in bolFailed, which cmdNext_Click
' reads to pick its closing message.
Partial Public Class frmRegisterOptions
    Inherits System.Windows.Forms.Form

    Public Sub New()
        MyBase.New()
        '
        'This call is required by the Windows Form Designer.
        '
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Must be set by whoever shows this form before OK is clicked. If it is not, each import fails
    ''' inside its Try, logs an error and the import is reported as failed.
    ''' </summary>
    Public objOutlook As Outlook9.Application
    Private bolCancel As Boolean
    Private bolFailed As Boolean

    ''' <summary>
    ''' Cancel is checked before the Sent Items pass, so a cancelled Contacts pass stops the whole
    ''' run. The closing message prefers Cancelled over Failed, and no message appears when neither
    ''' box was checked. The form closes in every case.
    ''' </summary>
    Private Sub cmdNext_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdNext.Click
        Me.Cursor = Cursors.WaitCursor

        If chkImportContacts.Checked = True Then
            If chkSendEmail.Checked = True Then
                Call addContactsToWhitelist(True)
            Else
                Call addContactsToWhitelist(False)
            End If
        End If
        If chkImportSent.Checked = True And bolCancel = False Then
            If chkSendEmail.Checked = True Then
                Call addSentToWhitelist(True)
            Else
                Call addSentToWhitelist(False)
            End If
        End If

        If chkImportSent.Checked = True Or chkImportContacts.Checked = True Then
            If bolCancel = True Then
                MsgBox("Import Cancelled")
            ElseIf bolFailed = True Then
                MsgBox("Import Failed")
            Else
                MsgBox("Import Complete")
            End If
        End If

        Me.Cursor = Cursors.Default
        Me.Close()

    End Sub

    ''' <summary>
    ''' Walks every item of the default Contacts folder and reads Email1Address through a Redemption
    ''' wrapper, appending the address when it is new. The list is saved once, after the loop, so a
    ''' cancel or an exception leaves the stored setting unchanged.
    ''' </summary>
    Public Sub addContactsToWhitelist(ByVal bolSendEmailToContact As Boolean)
        Try
            Dim strWhitelist As String = getRegSetting("WhiteList")
            Dim strWhitelistContact As String
            Dim objItem As Object
            Dim objSafeItem As Object
            Dim items As Object
            Dim bolNeedToAdd As Boolean
            Dim objSafeMail As Object
            Dim objEmail As Object
            ' Maximum is the item count read before the walk. The guard at the increment keeps
            ' Value from passing it if the folder holds a different number of items.
            prgImport.Maximum = objOutlook.Session.GetDefaultFolder(Outlook9.OlDefaultFolders.olFolderContacts).Items.Count
            prgImport.Visible = True
            lblStatus.Text = "Importing Outlook Contacts from Address Book"
            items = objOutlook.Session.GetDefaultFolder(Outlook9.OlDefaultFolders.olFolderContacts).Items
            For Each objItem In items

                ' A fresh SafeContactItem wraps each contact so its address can be read.
                objSafeItem = CreateObject("Redemption.SafeContactItem")
                objSafeItem.Item = objItem
                strWhitelistContact = objSafeItem.Email1Address
                bolNeedToAdd = False
                ' On an empty list, the first address replaces the empty string, so the stored
                ' value never starts with "^". A contact without an address adds nothing.
                If strWhitelistContact = "" Then
                ElseIf strWhitelist = "" Then
                    strWhitelist = strWhitelistContact
                    bolNeedToAdd = True
                ElseIf InStr(strWhitelist, "^") = 0 Then
                    ' With a single entry there is no separator, so a whole-string comparison is
                    ' the duplicate test.
                    If strWhitelist <> strWhitelistContact Then
                        strWhitelist = strWhitelist & "^" & strWhitelistContact
                        bolNeedToAdd = True
                    End If

                Else
                    ' An address counts as already present if it is a whole entry between "^".
                    If InStr("^" & strWhitelist & "^", "^" & strWhitelistContact & "^") = 0 Then
                        ' For the list "a@x^ab" and the contact "b", the search looks for "^b^" in
                        ' "^a@x^ab^", finds nothing, and adds it. A bare InStr for "b" would have
                        ' matched inside "ab" and wrongly skipped it.
                        strWhitelist = strWhitelist & "^" & strWhitelistContact
                        bolNeedToAdd = True
                    End If
                End If
                ' Only addresses added during this run are mailed. An address already in the
                ' stored list, or met earlier in the run, gets no message.
                If bolSendEmailToContact = True And bolNeedToAdd = True Then
                    objSafeMail = CreateObject("Redemption.SafeMailItem")
                    objEmail = objOutlook.CreateItem(Outlook9.OlItemType.olMailItem)
                    objSafeMail.Item = objEmail


                    objSafeMail.Recipients.Add(strWhitelistContact)
                    objSafeMail.Recipients.ResolveAll()
                    ' Both the subject and the body start with the EmailAddress setting.
                    objSafeMail.Subject = getRegSetting("EmailAddress") & " has added you to their SellaRa Safelist"
                    objSafeMail.body = getRegSetting("EmailAddress") & " has added you to their SellaRa SafeList, a list of verified safe contacts.  This will ensure that any emails you send to their email address will be certified spam free and safely delivered. " & _
                        Chr(13) & Chr(10) & Chr(13) & Chr(10) & _
                        "If you would like to eliminate spam and junk email from your inbox, you can download and try SellaRa Free for 30 days. Visit http://www.antispam.example." & Chr(13) & Chr(10) & _
                        "With one button, you will:" & Chr(13) & Chr(10) & _
                        Chr(9) & "*Delete the spam instantly" & Chr(13) & Chr(10) & _
                        Chr(9) & "*Block any sender you don’t want messages from" & Chr(13) & Chr(10) & _
                        Chr(9) & "*Filter and prevent spam from reaching your inbox " & Chr(13) & Chr(10) & _
                        Chr(9) & "*Unsubscribe from the spammers future mailings" & Chr(13) & Chr(10) & _
                        "SellaRa is a free download and can be installed and configured within minutes.  With complete control of your email, it's hard to imagine why anyone would settle for a simple spam filter or delete key." & Chr(13) & Chr(10) & _
                        "Take back control of your inbox and join SellaRa's fight against spam today! http://www.antispam.example"
                    objSafeMail.Send()

                    objSafeMail = Nothing
                End If
                objSafeItem = Nothing
                ' Without this guard, setting Value above Maximum would throw and end the import
                ' through the Catch.
                If prgImport.Value < prgImport.Maximum Then
                    prgImport.Value = prgImport.Value + 1
                End If
                ' Lets the form repaint and handle a Cancel click between items.
                Application.DoEvents()

                If bolCancel = True Then
                    ' Returning here skips saveRegSetting, so the addresses gathered so far are
                    ' dropped, though any messages already sent stay sent.
                    Return
                End If
            Next

            Call saveRegSetting("WhiteList", strWhitelist)
            lblStatus.Text = "Import Complete"
        Catch ex As Exception
            Call DebugWriter("Error frmRegisterOptions_addToWhitelist", ex.ToString)
            ' Filling the bar marks the end of this pass. bolFailed selects the "Import Failed"
            ' message unless a cancel also happened.
            prgImport.Value = prgImport.Maximum
            bolFailed = True
        End Try
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        ' Read by both import loops after each item, and by cmdNext_Click to skip the sent items
        ' and to choose its closing message.
        bolCancel = True
        Me.Close()
    End Sub
    ''' <summary>
    ''' Walks the Sent Items folder message by message and recipient by recipient. It applies the
    ''' same append rules and optional notice as the Contacts import, then saves the list once after
    ''' the loop. A wait on tmrFlush follows every message.
    ''' </summary>
    Public Sub addSentToWhitelist(ByVal bolSendEmailToContact As Boolean)
        Dim strWhiteList As String
        Dim intSentCount As Integer
        Dim i, k, lngUBound As Integer
        Dim lngRead As Object
        Dim strWhitelistContact As String
        Dim bolNeedToAdd As Boolean
        Dim objSafeMail As Object
        Dim objNewSafeMail As Object
        Dim objEmail As Object
        Dim objMapi As Object
        Dim strError As String

        Dim objNameSpace As Object

        Try
            strWhiteList = getRegSetting("WhiteList")
            objMapi = CreateObject("Redemption.MAPIUtils")

            objNameSpace = objOutlook.Session
            ' The count is read once, and it bounds both the loop and the progress bar.
            intSentCount = objNameSpace.GetDefaultFolder(Outlook9.OlDefaultFolders.olFolderSentMail).Items.Count
            prgImport.Maximum = intSentCount
            prgImport.Visible = True
            lblStatus.Text = "Importing Email Addresses from Sent Items"

            ' Each item is fetched again from the folder by its 1-based index, and so is each
            ' recipient.
            For i = 1 To intSentCount
                objSafeMail = CreateObject("Redemption.SafeMailItem")
                ' A new SafeMailItem wraps each sent message so its recipients' fields can be
                ' read.
                objSafeMail.Item = objNameSpace.GetDefaultFolder(Outlook9.OlDefaultFolders.olFolderSentMail).Items(i)
                lngUBound = objSafeMail.Recipients.Count
                For k = 1 To lngUBound
                    ' Two property fields are tried for each recipient. When the first read gives
                    ' Nothing, the second field is read instead.
                    lngRead = 1077805086
                    bolNeedToAdd = False
                    strWhitelistContact = CStr(objSafeMail.Recipients(k).Fields(lngRead))
                    If strWhitelistContact Is Nothing Then
                        lngRead = 805503006
                        strWhitelistContact = CStr(objSafeMail.Recipients(k).Fields(lngRead))
                    End If
                    ' Empty addresses are skipped, and duplicates are found as whole entries
                    ' between "^", as in the Contacts import.
                    If strWhitelistContact = "" Then
                    ElseIf strWhiteList = "" Then
                        strWhiteList = strWhitelistContact
                        bolNeedToAdd = True
                    ElseIf InStr(strWhiteList, "^") = 0 Then
                        If strWhiteList <> strWhitelistContact Then
                            strWhiteList = strWhiteList & "^" & strWhitelistContact
                            bolNeedToAdd = True
                        End If

                    Else
                        If InStr("^" & strWhiteList & "^", "^" & strWhitelistContact & "^") = 0 Then
                            strWhiteList = strWhiteList & "^" & strWhitelistContact
                            bolNeedToAdd = True
                        End If
                    End If


                    ' A notice goes only to an address this loop has just appended, built the same
                    ' way as in the Contacts import.
                    If bolSendEmailToContact = True And bolNeedToAdd = True Then
                        objNewSafeMail = CreateObject("Redemption.SafeMailItem")
                        objEmail = objOutlook.CreateItem(Outlook9.OlItemType.olMailItem)
                        objNewSafeMail.Item = objEmail


                        objNewSafeMail.Recipients.Add(strWhitelistContact)
                        objNewSafeMail.Recipients.ResolveAll()
                        objNewSafeMail.Subject = getRegSetting("EmailAddress") & " has added you to their SellaRa Safelist"
                        objNewSafeMail.body = getRegSetting("EmailAddress") & " has added you to their SellaRa SafeList, a list of verified safe contacts.  This will ensure that any emails you send to their email address will be certified spam free and safely delivered. " & _
                            Chr(13) & Chr(10) & Chr(13) & Chr(10) & _
                            "If you would like to eliminate spam and junk email from your inbox, you can download and try SellaRa Free for 30 days. Visit http://www.antispam.example." & Chr(13) & Chr(10) & _
                            "With one button, you will:" & Chr(13) & Chr(10) & _
                            Chr(9) & "*Delete the spam instantly" & Chr(13) & Chr(10) & _
                            Chr(9) & "*Block any sender you don’t want messages from" & Chr(13) & Chr(10) & _
                            Chr(9) & "*Filter and prevent spam from reaching your inbox " & Chr(13) & Chr(10) & _
                            Chr(9) & "*Unsubscribe from the spammers future mailings" & Chr(13) & Chr(10) & _
                            "SellaRa is a free download and can be installed and configured within minutes.  With complete control of your email, it's hard to imagine why anyone would settle for a simple spam filter or delete key." & Chr(13) & Chr(10) & _
                            "Take back control of your inbox and join SellaRa's fight against spam today! http://www.antispam.example"
                        objNewSafeMail.Send()

                        objNewSafeMail = Nothing
                    End If

                Next k
                objSafeMail = Nothing

                If prgImport.Value < prgImport.Maximum Then
                    prgImport.Value = prgImport.Value + 1
                End If
                ' Enabling tmrFlush and spinning until its Tick disables it holds each message for
                ' at least one timer interval, while MAPIUtils.Cleanup and DoEvents run
                ' repeatedly. Without the Tick handler this loop would never end.
                tmrFlush.Enabled = True
                Do While tmrFlush.Enabled = True
                    objMapi.Cleanup()
                    Application.DoEvents()
                Loop

                ' As in the Contacts import, returning skips the save, so this pass adds nothing
                ' to the stored list.
                If bolCancel = True Then
                    Return
                End If
            Next
            Call saveRegSetting("WhiteList", strWhiteList)
            lblStatus.Text = "Import Complete"
        Catch ex As Exception
            ' The same log label is used as in the Contacts import, so only the exception text
            ' tells the two passes apart.
            Call DebugWriter("Error frmRegisterOptions_addToWhitelist", ex.ToString & strError)
            prgImport.Value = prgImport.Maximum
            bolFailed = True
        End Try
    End Sub

    ''' <summary>
    ''' Only turns the timer off, which ends the wait loop in addSentToWhitelist.
    ''' </summary>
    Private Sub tmrFlush_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmrFlush.Tick
        tmrFlush.Enabled = False
    End Sub
    Private Sub frmRegisterOptions_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Each showing of the form starts with cancel cleared, so the imports run unless Cancel is
        ' clicked during this showing.
        bolCancel = False
    End Sub

End Class
