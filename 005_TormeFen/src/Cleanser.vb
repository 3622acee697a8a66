' Scans Outlook mail items for junk and, depending on stored settings, marks them read and moves
' them to a spam folder, while updating an optional progress form and running counters.
' multiProcess picks each folder to scan and calls cleanseData once per folder. cleanseSingleItem
' applies the same checks to the one item held in oItem. Both run the same ordered tests: a
' whitelisted sender skips them all; otherwise safe-senders-only, recipient list, URI rules,
' headers and blacklist run in turn, stopping at the first hit. Callers must set the folder or
' item, objSpamFolder, objNamespace and mobjdstViolators first, and results return through the
' CallBack given to the constructor.
Imports System.Drawing
Imports System.Reflection
Imports System.Runtime.InteropServices
Imports System.Threading

Public Class Cleanser

    ''' <summary>
    ''' Destination for Move. cleanseData and cleanseSingleItem set it to Nothing when they finish,
    ''' so it must be assigned again before each call.
    ''' </summary>
    Public objSpamFolder
    Public m_olOutlook ' As Outlook._OutlookApp
    ''' <summary>
    ''' cleanseData checks this for Nothing before every use, but cleanseNow and setDoneImage use it
    ''' directly, so those need a form.
    ''' </summary>
    Public mfrmStatus As frmProcessing
    Public mfrmConfig As frmConfig
    ''' <summary>
    ''' When True, cleanseData only takes items that are still unread.
    ''' </summary>
    Public bolOnlyProcessUnread As Boolean
    ''' <summary>
    ''' Folder scanned by cleanseData. multiProcess assigns it for each folder and releases the COM
    ''' reference after each scan.
    ''' </summary>
    Public mobjDefaultFolder
    ''' <summary>
    ''' Single item used by cleanseSingleItem and ReportMessage. Both dispose it when done, so it
    ''' must be set again before the next call.
    ''' </summary>
    Public oItem
    Public objAddIn As TormeFen.SellaRaAddIn
    Public objNamespace
    ''' <summary>
    ''' Only the first table is read. Each row needs a "URI" column, which is matched as a lowercase
    ''' substring of the lowercased body.
    ''' </summary>
    Public mobjdstViolators As System.Data.DataSet

    ''' <summary>
    ''' Restricted Items collection for the current folder. It is disposed at the end of cleanseData
    ''' on every path.
    ''' </summary>
    Private objMessageItems
    ''' <summary>
    ''' Invoked with the number of items iterated and the number found as junk.
    ''' </summary>
    Private CallBackMethod As CallBack
    Private objMailItem


    ''' <summary>
    ''' Walks every mail item in mobjDefaultFolder, runs the junk tests on each and reports
    ''' progress. Swallows ordinary errors after cleanup, so a caller cannot tell a failed scan from
    ''' an empty one except through the callback not firing.
    ''' </summary>
    Public Sub cleanseData()


        Dim bolSpamFound As Boolean
        Dim iRuleCount As Integer
        Dim lngCnt As Integer
        Dim lngI As Integer
        Dim lngSpamCount As Integer
        Dim lngMessageCount As Integer
        Dim lngMessagesFound As Integer
        Dim colMessages As New Collection

        Try
            Dim strBody As String
            Dim strAutoRead As String
            Dim strFromAddress As String
            Dim strMoveToSpamFolder As String


            ' Settings are read once per run and compared as the strings "True" and "False".
            strAutoRead = getRegSetting("AutoRead")
            strMoveToSpamFolder = getRegSetting("MoveToSpamFolder")

            objMessageItems = mobjDefaultFolder.Items

            If bolOnlyProcessUnread = True Then
                objMessageItems = objMessageItems.Restrict("[MessageClass] = 'IPM.NOTE' AND [Unread]=True")
            Else
                objMessageItems = objMessageItems.Restrict("[MessageClass] = 'IPM.NOTE'")
            End If

            lngMessageCount = objMessageItems.Count

            ' Outlook collections are 1-based. All items are copied into colMessages before any is
            ' moved, so moving one out of the folder in the next loop cannot shift the indexes
            ' being read here.
            For lngI = 1 To lngMessageCount
                objMailItem = objMessageItems.item(lngI)
                colMessages.Add(objMailItem)
            Next

            Debug.WriteLine("Done Getting Items")

            ' Index of the last rule row. With no rows it is -1 and the rule loop below runs zero
            ' times.
            iRuleCount = mobjdstViolators.Tables(0).Rows.Count - 1

            DebugWriter("After MessageCount", lngMessageCount)
            If IsNothing(mfrmStatus) = False Then
                ' lngCnt counts every item in colMessages, including those skipped below, so the
                ' bar reaches Maximum on the last item.
                mfrmStatus.prgBar.Maximum = lngMessageCount
            End If


            For Each objMailItem In colMessages
                lngCnt = lngCnt + 1
                Debug.WriteLine("Processed " + lngCnt.ToString)
                strFromAddress = ""
                DebugWriter("In loop", "")
                If IsNothing(mfrmStatus) = False Then
                    If Not mfrmStatus.prgBar.Value = mfrmStatus.prgBar.Maximum Then
                        mfrmStatus.prgBar.Value = lngCnt
                    End If

                End If
                ' Items whose MessageClass is not exactly "IPM.Note" are only logged. They add
                ' nothing to MessagesProcessed but are still counted in lngCnt.
                If objMailItem.MessageClass = "IPM.Note" Then

                    DebugWriter("Item Processing", "")
                    If IsNothing(mfrmStatus) = False Then
                        mfrmStatus.lblProcessingStatus.Text = "Processing message " & lngCnt & " of " & lngMessageCount
                    End If

                    bolSpamFound = False
                    ' The body is lowercased once, so the rule comparisons below only need to
                    ' lowercase the rule side.
                    strBody = LCase(GetBody(objMailItem))
                    strFromAddress = GetFromAddress(objMailItem)


                    ' A whitelisted sender skips every junk test but is still counted in
                    ' MessagesProcessed.
                    If Not isEmailAddressOnWhitelist(strFromAddress) = True Then
                        ' With SafeSendersOnly set, every sender not on the whitelist is junk and
                        ' the later tests are skipped.
                        If getRegSetting("SafeSendersOnly") = "True" Then
                            bolSpamFound = True
                        End If
                        ' OnlyConfiguredEmail marks the item junk unless one of its recipients
                        ' matches a configured address. A failure inside that check returns False,
                        ' which also marks it junk.
                        If bolSpamFound = False And getRegSetting("OnlyConfiguredEmail") = "True" Then
                            If Not isEmailAddressOnRecipientList(objMailItem) Then
                                bolSpamFound = True
                            End If
                        End If

                        If bolSpamFound = False Then
                            For lngI = 0 To iRuleCount
                                If InStr(strBody, LCase(mobjdstViolators.Tables(0).Rows(lngI).Item("URI"))) > 0 Then
                                    bolSpamFound = True
                                    Exit For
                                End If
                            Next
                        End If
                        ' Each later test runs only while nothing has been found, so the order is
                        ' whitelist, safe senders, recipients, URI rules, headers, blacklist.
                        If bolSpamFound = False Then
                            bolSpamFound = CheckHeaders(objMailItem)
                        End If
                        If bolSpamFound = False Then
                            bolSpamFound = isEmailAddressOnBlacklist(strFromAddress, strBody)
                        End If
                        If bolSpamFound Then
                            ' The empty Catch means a failed mark-read or move still counts the
                            ' item as found.
                            Try
                                If strAutoRead = "True" Then
                                    objMailItem.UnRead = False
                                End If

                                ' Any value other than exactly "False", including an empty
                                ' setting, moves the item.
                                If Not strMoveToSpamFolder = "False" Then
                                    objMailItem.Move(objSpamFolder)
                                End If
                            Catch
                            End Try
                            ' lngMessagesFound is the junk found in this run, shown on the form and passed
                            ' to the callback. "SpamFound" is the stored total across runs.
                            lngMessagesFound = lngMessagesFound + 1
                            ' The stored total is read, incremented and written back, so a stored
                            ' 41 becomes 42.
                            lngSpamCount = getRegSetting("SpamFound")
                            lngSpamCount = lngSpamCount + 1
                            saveRegSetting("SpamFound", lngSpamCount)

                            If IsNothing(mfrmStatus) = False Then
                                mfrmStatus.lblMessagesFound.Text = "Messages found: " & lngMessagesFound
                            End If
                        End If
                    End If
                    ' lngSpamCount is reused here as a temporary for the processed total, which
                    ' grows for every IPM.Note item whether it was junk or not.
                    lngSpamCount = getRegSetting("MessagesProcessed")

                    lngSpamCount = lngSpamCount + 1
                    saveRegSetting("MessagesProcessed", lngSpamCount)
                Else
                    Debug.WriteLine(objMailItem.MessageClass)
                End If

            Next


            If IsNothing(mfrmStatus) = False Then
                mfrmStatus.lblProcessingStatus.Text = "Done Processing: " & lngCnt & " Messages Processed"
            End If
            If IsNothing(mfrmStatus) = False Then
                mfrmStatus.cmdClose.Text = "Close"
            End If

            If IsNothing(mfrmStatus) = False Then
                setDoneImage()



            End If

            ' The callback fires only on the normal path. The abort and error handlers below
            ' return without calling it.
            If IsNothing(CallBackMethod) = False Then
                CallBackMethod.Invoke(lngCnt, lngMessagesFound)
            End If


            ' COM references are released here. objSpamFolder is cleared as well, which is why
            ' multiProcess assigns it again before each folder.
            Try
                For Each objMailItem In colMessages
                    DisposeObject(objMailItem)
                Next
                DisposeObject(objMessageItems)
                objSpamFolder = Nothing
            Catch
            End Try
            colMessages = Nothing
        Catch ex As ThreadAbortException
            Debug.WriteLine("Cleanse Data Abort1")
            Try
                For Each objMailItem In colMessages
                    DisposeObject(objMailItem)
                Next
                DisposeObject(objMessageItems)
                objSpamFolder = Nothing
            Catch
            End Try
            Exit Sub
        Catch ex As Exception
            Debug.WriteLine("Cleanse Data error: " + ex.ToString)
            If IsNothing(mfrmStatus) = False Then
                setDoneImage()
            End If

            DebugWriter("Error Cleanser_cleanseData", ex.ToString)

            For Each objMailItem In colMessages
                Try
                    DisposeObject(objMailItem)
                Catch
                End Try
            Next
            colMessages = Nothing
            objSpamFolder = Nothing
            DisposeObject(objMessageItems)
        End Try
    End Sub


    ''' <summary>
    ''' Scans the current mobjDefaultFolder with a status form. mfrmStatus is used without a Nothing
    ''' check, so without a form the general handler logs the error and no scan runs.
    ''' </summary>
    Public Sub cleanseNow()


        Try

            mfrmStatus.lblProcessingStatus.Text = "Checking for updates..."
            mfrmStatus.lblProcessingStatus.Text = "Starting cleanse process..."

            cleanseData()

            ' cleanseData handles its own ordinary errors, so the Close button is enabled even
            ' after a failed scan.
            mfrmStatus.cmdClose.Enabled = True

        Catch ex As ThreadAbortException
            Try
                mfrmStatus = Nothing
            Catch
            End Try
            Debug.WriteLine("Cleanse Now Abort")
            Exit Sub
        Catch ex As Exception
            DebugWriter("Error Cleanser_cleanseNow", ex.ToString)
        End Try
    End Sub


    ''' <summary>
    ''' Stores "Unregistered" when no email address is set. Otherwise it asks the opt-out service
    ''' for the subscriber status, registers product 2 once, and stores the status it gets back.
    ''' </summary>
    Public Sub checkMemberStatus()
        Dim optOut As New OptOutServices.OptOutNotifier
        Dim strEmailAddress As String
        Dim strRegisteredProducts As String

        Try
            If getRegSetting("EmailAddress") = "" Then
                saveRegSetting("MemberStatus", "Unregistered")
            Else
                strEmailAddress = getRegSetting("EmailAddress")
                Dim strSomething As String
                strSomething = optOut.subscriberStatus(strEmailAddress)

                strRegisteredProducts = getRegSetting("RegisteredProducts")

                ' RegisteredProducts is a space-joined list. After registering, " 2" is appended,
                ' so "" becomes " 2" and later calls skip the registration.
                If InStr(strRegisteredProducts, "2") = 0 Then
                    optOut.registerProduct(getRegSetting("EmailAddress"), 2)
                    strRegisteredProducts = strRegisteredProducts & " 2"
                    saveRegSetting("RegisteredProducts", strRegisteredProducts)
                End If

                ' When the service returns Nothing, "Unregistered" is stored instead.
                If IsNothing(strSomething) Then
                    saveRegSetting("MemberStatus", "Unregistered")
                Else
                    saveRegSetting("MemberStatus", strSomething)
                End If

            End If

            ' The buttons are refreshed in both branches. An exception earlier in the method skips
            ' the refresh.
            objAddIn.refreshButtons()
        Catch ex As Exception
            Debug.WriteLine("Check Member Status: " + ex.ToString)
            DebugWriter("Error Cleanser_checkMemberStatus", ex.ToString)
        End Try
    End Sub


    ''' <summary>
    ''' Scans the inbox when AutoFolders is empty, and otherwise each folder listed in it. Each
    ''' folder goes through cleanseData separately, so the callback fires once per folder.
    ''' </summary>
    Public Sub multiProcess()


        Try

            If IsNothing(mfrmStatus) = False Then
                mfrmStatus.lblProcessingStatus.Text = "Checking for updates..."
            End If

            Dim lngCnt As Integer
            Dim strFolders As String
            Dim strItemFolder() As String
            Dim strIDs() As String

            strFolders = getRegSetting("AutoFolders")
            If strFolders = "" Then
                Try
                    ' One retry is made. If the second attempt also fails, control goes to the
                    ' outer Catch and nothing is scanned.
                    mobjDefaultFolder = objNamespace.GetDefaultFolder(Outlook9.OlDefaultFolders.olFolderInbox)
                Catch
                    mobjDefaultFolder = objNamespace.GetDefaultFolder(Outlook9.OlDefaultFolders.olFolderInbox)
                End Try

                cleanseData()

                If Marshal.IsComObject(mobjDefaultFolder) Then Marshal.ReleaseComObject(mobjDefaultFolder)
            Else
                ' Entries are separated by "~" and fields within an entry by "^". Field 1 is the
                ' folder ID. cleanseData clears objSpamFolder, so it is set again for each folder.
                Dim objSpam = objSpamFolder
                ' For example, "a^b^ID1~c^d^ID2" gives two entries, and field 1 of each yields
                ' "ID1" and "ID2".
                strItemFolder = strFolders.Split("~")
                For lngCnt = 0 To strItemFolder.Length - 1
                    'Maintype ^ subtypeletter ^ subtype
                    strIDs = strItemFolder(lngCnt).Split("^")
                    Try
                        ' An ID that cannot be resolved falls back to the inbox, so the inbox can
                        ' be scanned more than once in one run.
                        mobjDefaultFolder = objNamespace.GetFolderFromID(strIDs(1))
                    Catch
                        mobjDefaultFolder = objNamespace.GetDefaultFolder(Outlook9.OlDefaultFolders.olFolderInbox)
                    End Try
                    objSpamFolder = objSpam
                    cleanseData()
                    ' Released after each folder, before the next assignment overwrites the
                    ' reference.
                    If Marshal.IsComObject(mobjDefaultFolder) Then Marshal.ReleaseComObject(mobjDefaultFolder)

                Next lngCnt
            End If

            If IsNothing(mfrmStatus) = False Then
                mfrmStatus.cmdClose.Enabled = True

            End If
        Catch ex As Exception
            ' On error the current folder reference is still released before logging.
            If Marshal.IsComObject(mobjDefaultFolder) Then Marshal.ReleaseComObject(mobjDefaultFolder)
            Debug.WriteLine("Multi Process : " + ex.ToString)
            DebugWriter("Error Cleanser_mutliProcess", ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Reads one property of the message through a SafeMailItem wrapper, looked up by its numeric
    ''' tag, and returns it as the sender address. Returns "" on any failure, and the whitelist and
    ''' blacklist tests treat "" as no match.
    ''' </summary>
    Public Function GetFromAddress(ByVal objMsg As Object) As String
        Dim objSafe
        Try

            objSafe = CreateObject("Redemption.SafeMailItem")
            Dim objPR, Res
            objPR = 203358238
            objSafe.Item = objMsg
            Res = objSafe.Fields(objPR)

            objSafe = Nothing
            Return Res
        Catch ex As Exception
            objSafe = Nothing
            Debug.WriteLine("Get from: " + ex.ToString)
            DebugWriter("Error Cleanser_GetFromAddress", ex.ToString)
            Return ""
        End Try
    End Function

    Public Function isEmailAddressOnWhitelist(ByVal strEmailAddress As String) As Boolean
        Try
            Dim strWhiteList As String

            strWhiteList = getRegSetting("WhiteList")

            If strEmailAddress = "" Then
                Return False
            End If
            If strWhiteList = "" Then
                Return False
            End If
            If InStr(LCase(strWhiteList), LCase(strEmailAddress)) Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Debug.WriteLine("White List: " + ex.ToString)
            DebugWriter("Error Cleanser_isEmailAddressOnWhiteList", ex.ToString)
        End Try
    End Function

    Public Function isEmailAddressOnBlacklist(ByVal strEmailAddress As String, ByVal strBody As String) As Boolean
        Try
            Dim lngCnt As Integer
            Dim strBlackList As String
            Dim strBlackListSplit() As String
            Dim bolSpam As Boolean = False
            strBlackList = getRegSetting("BlackList")

            If strBlackList = "" Then
                bolSpam = False
            ElseIf strEmailAddress <> "" And InStr(LCase(strBlackList), LCase(strEmailAddress)) Then
                bolSpam = True
            Else
                strBlackListSplit = strBlackList.Split("^")
                For lngCnt = 0 To strBlackListSplit.Length - 1
                    If InStr(LCase(strBody), LCase(strBlackListSplit(lngCnt))) Then
                        bolSpam = True
                    End If
                Next
            End If
            Return bolSpam
        Catch ex As Exception
            Debug.WriteLine("Black Liost " + ex.ToString)
            DebugWriter("Error Cleanser_isEmailAddressOnBlackList", ex.ToString)
        End Try
    End Function

    ''' <summary>
    ''' cleanseSingleItem invokes the callback without a Nothing check, so cb must be set for that
    ''' path.
    ''' </summary>
    Public Sub New(ByVal cb As CallBack)
        MyBase.New()
        Me.CallBackMethod = cb
    End Sub

    ''' <summary>
    ''' Swaps the form's picture to an image embedded in the assembly. The resource name must match
    ''' the manifest name exactly. A missing resource or form is only logged.
    ''' </summary>
    Public Sub setDoneImage()
        Try
            Dim strStream As System.IO.Stream
            Dim running As [Assembly] = [Assembly].GetExecutingAssembly()
            strStream = running.GetManifestResourceStream("TormeFen.cleannow-off.gif")
            mfrmStatus.picProcessing.Image = Image.FromStream(strStream)
        Catch ex As Exception
            Debug.WriteLine("Done Image: " + ex.ToString)
            DebugWriter("Error Cleanser_setDoneImage", ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Runs the same test sequence as cleanseData on oItem alone, with the same settings and
    ''' counters, but without progress form updates.
    ''' </summary>
    Public Sub cleanseSingleItem()
        Dim bolSpamFound As Boolean

        Dim lngI As Integer
        Dim iRuleCount As Integer
        Dim lngSpamCount As Integer
        Dim lngCnt As Integer
        Dim lngMessagesFound As Integer

        Try
            Dim strBody As String
            Dim strFromAddress As String
            Dim strMoveToSpamFolder As String
            Dim strAutoRead As String

            strAutoRead = getRegSetting("AutoRead")
            strMoveToSpamFolder = getRegSetting("MoveToSpamFolder")

            iRuleCount = mobjdstViolators.Tables(0).Rows.Count - 1
            ' A non-IPM.Note item is not counted, but the callback below still fires with a found
            ' count of 0.
            If oItem.MessageClass = "IPM.Note" Then
                bolSpamFound = False
                strBody = LCase(GetBody(oItem))
                strFromAddress = GetFromAddress(oItem)

                If Not isEmailAddressOnWhitelist(strFromAddress) = True Then
                    If getRegSetting("SafeSendersOnly") = "True" Then
                        bolSpamFound = True
                    End If
                    If bolSpamFound = False And getRegSetting("OnlyConfiguredEmail") = "True" Then
                        If Not isEmailAddressOnRecipientList(oItem) Then
                            bolSpamFound = True
                        End If
                    End If
                    If bolSpamFound = False Then
                        For lngI = 0 To iRuleCount
                            If InStr(strBody, LCase(mobjdstViolators.Tables(0).Rows(lngI).Item("URI"))) > 0 Then
                                bolSpamFound = True
                                Exit For
                            End If
                        Next
                    End If
                    If bolSpamFound = False Then
                        bolSpamFound = CheckHeaders(oItem)
                    End If

                    If bolSpamFound = False Then
                        bolSpamFound = isEmailAddressOnBlacklist(strFromAddress, strBody)
                    End If

                    If bolSpamFound Then
                        Try
                            If strAutoRead = "True" Then
                                oItem.UnRead = False
                            End If

                            If Not strMoveToSpamFolder = "False" Then
                                oItem.Move(objSpamFolder)
                            End If

                        Catch

                        End Try
                        lngMessagesFound = lngMessagesFound + 1

                        lngSpamCount = getRegSetting("SpamFound")
                        lngSpamCount = lngSpamCount + 1
                        saveRegSetting("SpamFound", lngSpamCount)

                    End If
                End If

                lngSpamCount = getRegSetting("MessagesProcessed")

                lngSpamCount = lngSpamCount + 1
                saveRegSetting("MessagesProcessed", lngSpamCount)

            End If


            ' The callback runs whether or not the item matched, and the found count is always 0
            ' or 1.
            CallBackMethod.Invoke(lngCnt, lngMessagesFound)

            ' oItem and objSpamFolder are cleared on both the success and error paths, so both
            ' must be set before the next call.
            Try
                DisposeObject(oItem)
                objSpamFolder = Nothing
            Catch
            End Try


        Catch ex As Exception
            Debug.WriteLine("Cleanse Single: " + ex.ToString)
            Try
                objSpamFolder = Nothing
                DisposeObject(oItem)
            Catch
            End Try

            DebugWriter("Error Cleanser_cleanseSingleItem", ex.ToString)
            Exit Sub
        End Try
    End Sub


    ''' <summary>
    ''' Sends an IPM.Note item to the opt-out service as a spam report. The report text is built
    ''' from the sender, the SentOn time, the subject and headers, the stored MemberID and the body.
    ''' The recipient address from getToAddress is passed as the member ID argument.
    ''' </summary>
    Public Sub ReportMessage()
        Dim objDataSet As New System.Data.DataSet
        Dim strMessageClass As String

        Try
            Dim strFromAddress As String
            Dim strMemberID As String
            Dim strHeader As String
            Dim strBody As String

            strMessageClass = oItem.MessageClass
            If strMessageClass = "IPM.Note" Then
                strFromAddress = GetFromAddress(oItem)
                strMemberID = getToAddress(oItem)
                strHeader = GetSubjectAndHeaders(oItem)

                Dim optOut As New OptOutServices.OptOutNotifier

                strBody = GetBody(oItem)


                Dim strResult As String

                strResult = optOut.reportSpamByMemberID(strMemberID, "from:[" + strFromAddress + "]" & vbLf & vbCr & " date: " & _
                oItem.SentOn & vbLf & vbCr & _
                strHeader & vbLf & vbCr & "[MEMBERID:" & getRegSetting("MemberID") & "]" & vbLf & vbCr & strBody)
                ' The body is passed in its original case, unlike the cleanse paths, which
                ' lowercase it.
                parseTextData(strBody)

                Try
                    ' On the normal path the item is disposed only when it was an IPM.Note.
                    DisposeObject(oItem)
                Catch
                End Try

            End If
        Catch ex As Exception
            Debug.WriteLine("Report Message: " + ex.ToString)
            Try
                DisposeObject(oItem)
            Catch
            End Try

            DebugWriter("Error SellaRaAddIn_ReportMessage", ex.ToString)
        End Try
    End Sub


    ''' <summary>
    ''' Returns True if any recipient's address equals, ignoring case, the stored EmailAddress or
    ''' any "^"-separated entry of SeconaryEmailList. Every recipient is checked because there is no
    ''' early exit. Returns False on any exception.
    ''' </summary>
    Public Function isEmailAddressOnRecipientList(ByVal objMsg As Object) As Boolean
        Dim objSafe, objMAPI
        Dim strPR_EMAIL_ADDRESS As String
        Dim strPRCall As String
        Dim strAddress As String
        Try
            Dim lngCnt As Integer
            Dim bolCfgFound As Boolean
            Dim vntRecipient
            Dim strNames As String
            objSafe = CreateObject("Redemption.SafeMailItem")
            objMAPI = CreateObject("Redemption.MAPIUtils")

            objSafe.Item = objMsg

            strNames = getRegSetting("SeconaryEmailList")
            For Each vntRecipient In objSafe.Recipients
                strPRCall = 972947486
                ' Up to three property tags are tried in turn, and the first one that returns a
                ' value is used as the address.
                strPR_EMAIL_ADDRESS = vntRecipient.fields(strPRCall)
                If strPR_EMAIL_ADDRESS Is Nothing Then
                    strPRCall = 1077805086
                    strPR_EMAIL_ADDRESS = vntRecipient.fields(strPRCall)
                End If
                If strPR_EMAIL_ADDRESS Is Nothing Then
                    strPRCall = 805503006
                    strPR_EMAIL_ADDRESS = vntRecipient.fields(strPRCall)
                End If
                strAddress = strPR_EMAIL_ADDRESS
                If Not strNames = "" Then
                    Dim strNamesSplit() As String
                    'Check secondary emails
                    strNamesSplit = strNames.Split("^")
                    For lngCnt = 0 To strNamesSplit.Length - 1
                        If UCase(strAddress) = UCase(strNamesSplit(lngCnt)) Then
                            bolCfgFound = True
                        End If
                    Next
                End If
                If UCase(strAddress) = UCase(getRegSetting("EmailAddress")) Then
                    bolCfgFound = True
                End If
                ' The address is cleared before the next recipient so a value from one recipient
                ' cannot carry over to the next.
                strAddress = Nothing
                objMAPI.cleanup()
            Next
            objSafe = Nothing
            Return bolCfgFound
        Catch ex As Exception
            Debug.WriteLine("Cehck Recip List: " + ex.ToString)
            objSafe = Nothing
            Return False

        End Try
    End Function


End Class
