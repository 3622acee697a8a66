Imports System.Web
Imports System.Net
Imports System.Math
Imports System.Text
Imports System.IO
Imports System.Net.Dns
Imports AltaVel.OptOutServices
Imports System.Windows.Forms
Public Class EmailProcessor

    Public strOptOutEmail As String
    ''' <summary>
    ''' Per-row flag read from the "Untrusted" column. When True, findForm and checkForEmailOptOut
    ''' still parse the message but do not call postOptOut or postOptOutEmail. The no-form branch of
    ''' findForm still calls recordOptOut whatever this flag holds.
    ''' </summary>
    Public bolUntrusted As Boolean
    Private CallBackMethod As CallBack
    Public objForm As frmMain
    ''' <summary>
    ''' Holds each host whose request failed in checkURL. checkURL skips any later URL on a listed
    ''' host, and the list lasts for the object's lifetime, across rows and batches.
    ''' </summary>
    Private aryBadURL As New ArrayList
    ''' <summary>
    ''' Filled by getNotificationsToProcess. processEmail expects two tables in it:
    ''' spgetOptOutEmails (one row per opt-out to attempt) and tblViolationsToProcess (which holds
    ''' the message text).
    ''' </summary>
    Private dstOptOut As New DataSet
    Private objOpt As New OptOutServices.OptOutNotifier
    ''' <summary>
    ''' The ViolationToProcessID of the row being processed, which recordOptOut passes to the
    ''' service so each recorded opt-out is tied to that violation.
    ''' </summary>
    Private mintViolationToProcessID As Integer
    ''' <summary>
    ''' Reset to False for each row and set True by recordOptOut. processEmail checks it to decide
    ''' whether the mailto pass is still needed after the link pass.
    ''' </summary>
    Private bolOptOutPosted As Boolean

    Public Sub New(ByVal cb As CallBack)

        Try
            CallBackMethod = cb
        Catch ex As Exception
            DebugWriter("Error EmailProcessor_New", ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Walks every opt-out row, loads its spam text and tries link-based opt-outs first, then
    ''' mailto ones. It returns at once when the dataset is Nothing or has no tables.
    ''' </summary>
    Public Sub processEmail()

        Try
            If IsNothing(dstOptOut) Then
                Exit Sub
            Else
                If dstOptOut.Tables.Count = 0 Then
                    Exit Sub
                End If
            End If

            ' The upper bound is Rows.Count - 1, so an empty table gives -1 and the loop body
            ' never runs.
            Dim intCount As Integer = dstOptOut.Tables("spgetOptOutEmails").Rows.Count - 1
            Dim intI As Integer
            Dim strResult As String
            For intI = 0 To intCount
                ' Each row has its own Try, so a failure on one row is logged and the loop moves
                ' on to the next. For example, a row with no matching violation makes dv(0) throw.
                Try
                    bolOptOutPosted = False
                    strOptOutEmail = dstOptOut.Tables("spgetOptOutEmails").Rows(intI).Item("EmailAddress")
                    bolUntrusted = dstOptOut.Tables("spgetOptOutEmails").Rows(intI).Item("Untrusted")

                    ' DefaultView is the table's shared view. Its RowFilter is replaced on every
                    ' pass, so dv(0) is the first violation row whose ID matches the current
                    ' opt-out row.
                    Dim dv As DataView = dstOptOut.Tables("tblViolationsToProcess").DefaultView

                    dv.RowFilter = "ViolationToProcessID = " & dstOptOut.Tables("spgetOptOutEmails").Rows(intI).Item("ViolationToProcessID")
                    mintViolationToProcessID = dstOptOut.Tables("spgetOptOutEmails").Rows(intI).Item("ViolationToProcessID")

                    ' Lowercasing here lets the lowercase patterns searched in parseTextData and
                    ' checkForEmailOptOut match whatever case the message used.
                    strResult = LCase(dv(0).Item("SpamMessageText"))

                    Call parseTextData(strResult)
                    ' Order matters here. A mailto removal is sent only when no web opt-out was
                    ' recorded for this row during parseTextData.
                    If bolOptOutPosted = False Then
                        Call checkForEmailOptOut(strResult)
                    End If

                    ' A running counter kept through getRegSetting and saveRegSetting. It is read,
                    ' incremented and written back for every row that gets this far, whether or
                    ' not anything was posted.
                    Dim intCountProcessed As Integer = CInt(getRegSetting("EmailsProcessed"))
                    intCountProcessed = intCountProcessed + 1
                    Call saveRegSetting("EmailsProcessed", intCountProcessed)
                    Application.DoEvents()
                Catch ex As Exception
                    DebugWriter("Error EmailProcessor_ProcessEmail", ex.ToString)
                End Try
            Next
        Catch ex As Exception
            DebugWriter("Error EmailProcessor_ProcessEmail", ex.ToString)
            Application.DoEvents()
        End Try

    End Sub

    ''' <summary>
    ''' Fetches one URL, hands the page to findForm and counts the visit. Any failure marks the
    ''' URL's host as bad, so the host is skipped for the rest of the object's life.
    ''' </summary>
    Public Sub checkURL(ByVal strURL As String)

        Dim objHTTPRequest As HttpWebRequest
        Dim objHTTPReply As WebResponse
        Dim objHTTPStream As Stream
        Dim objHTTPRead As StreamReader

        Try

            ' Create throws for a malformed or unsupported URI. objHTTPRequest then stays Nothing,
            ' so the Catch logs the error but adds no host.
            objHTTPRequest = CType(HttpWebRequest.Create(strURL), HttpWebRequest)
            objHTTPRequest.AllowAutoRedirect = True
            ' Timeout is in milliseconds, so 10000 gives each request 10 seconds.
            objHTTPRequest.Timeout = 10000
            Dim intC As Integer = aryBadURL.IndexOf(objHTTPRequest.RequestUri.Host)
            If intC = -1 Then
                ' The host is resolved before the request is sent. A resolution failure throws
                ' into the Catch, which adds the host to aryBadURL.
                Dim objHost As System.Net.IPHostEntry = System.Net.Dns.GetHostByName(objHTTPRequest.RequestUri.Host)
                ' GetResponse throws a WebException for timeouts and error status codes. Those
                ' cases also land in the Catch and blacklist the host.
                objHTTPReply = objHTTPRequest.GetResponse()
                objHTTPStream = objHTTPReply.GetResponseStream()
                objHTTPRead = New StreamReader(objHTTPStream)

                Dim strReadData As String = objHTTPRead.ReadToEnd

                ' The request object is passed on so that postOptOut can read its Address, the URI
                ' after any redirects, and resolve relative form actions against it.
                findForm(strReadData, objHTTPRequest, strURL)
                Dim intSites As Integer
                intSites = CInt(getRegSetting("URLSVisited"))
                intSites = intSites + 1
                Call saveRegSetting("URLSVisited", intSites)
                Application.DoEvents()

                objHTTPStream.Close()
                objHTTPRead.Close()
                objHTTPStream = Nothing
                objHTTPRead = Nothing
                objHTTPRequest = Nothing
                objHTTPReply = Nothing
            End If

        Catch ex As Exception
            DebugWriter("Error EmailProcessor_CheckURL", ex.ToString)
            If Not objHTTPReply Is Nothing Then
                objHTTPReply.Close()
            End If
            If Not objHTTPRequest Is Nothing Then
                aryBadURL.Add(objHTTPRequest.RequestUri.Host)
            End If
        End Try

    End Sub

    Public Sub parseHTMLData(ByVal display As String)

        Try

            display = LCase(display)
            Dim intLink As Integer
            Dim intLinkEnd As Integer
            Dim intFirstQuote As Integer
            intLink = InStr(display, "href=")
            Do While intLink > 0
                Dim strHREF As String = Mid(display, intLink + 5)
                intLinkEnd = InStr(strHREF, ">")
                ' If no ">" follows, intLinkEnd is 0 and Left receives -1 and throws. The Catch
                ' logs this, which ends the scan.
                Dim strHREF2 As String = Left(strHREF, intLinkEnd - 1)
                ' The search starts at the second character so that an opening quote is not taken
                ' as the closing one. A double quote is tried first, then a single quote, then a
                ' space, then the tag end.
                intFirstQuote = InStr(Mid(strHREF2, 2), Chr(34))
                If intFirstQuote = 0 Then
                    intFirstQuote = InStr(Mid(strHREF2, 2), "'")
                End If
                If intFirstQuote = 0 Then
                    intFirstQuote = InStr(Mid(strHREF2, 2), " ")
                End If
                If intFirstQuote = 0 Then
                    intFirstQuote = intLinkEnd
                End If
                Dim strURL As String = Mid(strHREF2, 1, intFirstQuote)
                strURL = Replace(strURL, Chr(34), "")
                strURL = Replace(strURL, "'", "")
                Call checkURL(strURL)

                intLink = intLink + intLinkEnd
                display = Mid(display, intLink + 7)
                intLink = InStr(display, "href=")
            Loop
        Catch ex As Exception
            DebugWriter("Error EmailProcessor_ParseHTMLData", ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Decides whether a fetched page is a removal page, parses its first form, and submits the
    ''' opt-out address when the form's shape allows. A page with no form counts as an opt-out when
    ''' it already shows the address.
    ''' </summary>
    Public Sub findForm(ByVal strData As String, ByVal objRequest As WebRequest, ByVal strRealURL As String)

        Dim aryHidden As New ArrayList
        Dim bolFound As Boolean
        Dim bolRemove As Boolean

        Try

            strData = LCase(strData)

            Dim intApp As Integer
            Dim intCount As Integer
            Dim strForm As String
            Dim strAction As String
            Dim strName As String
            Dim strValue As String
            Dim strElementName As String
            Dim intName As Integer
            Dim intCheck As Integer
            Dim intPos As Integer
            Dim intStart As Integer
            Dim intEnd As Integer
            Dim aryForm() As String

            ' InStr returns 0 when the text is absent, and Nothing compared with an Integer is 0.
            ' "remove" matches inside any word, such as "removed", while the other keywords need a
            ' space on each side.
            If InStr(LCase(strData), "remove") <> Nothing Then
                bolRemove = True
            ElseIf InStr(LCase(strData), " unsubscribe ") <> Nothing Then
                bolRemove = True
            ElseIf InStr(LCase(strData), " block ") <> Nothing Then
                bolRemove = True
            End If

            ' This block runs after the one above, so its keywords win. A page containing both
            ' "remove" and " subscribe " ends with bolRemove False. " subscribe " does not match
            ' inside " unsubscribe ", because the character before "subscribe" there is "n".
            If InStr(LCase(strData), " search ") <> Nothing Then
                bolRemove = False
            ElseIf InStr(LCase(strData), " join ") <> Nothing Then
                bolRemove = False
            ElseIf InStr(LCase(strData), " subscribe ") <> Nothing Then
                bolRemove = False
            End If


            ' Only the first form on the page is examined. It ends at "</form>", else at
            ' "</html>", else at the end of the page.
            intApp = InStr(strData, "<form")
            If intApp > 0 Then
                strForm = Mid(strData, intApp)
                intEnd = InStr(strForm, "</form>")
                If intEnd = 0 Then
                    intEnd = InStr(strForm, "</html>")
                End If
                If intEnd = 0 Then
                    intEnd = Len(strForm)
                End If
                strForm = LCase(Mid(strForm, 1, intEnd))
                ' Splitting on "<" gives one element per tag, each starting with the tag name and
                ' its attributes.
                aryForm = strForm.Split("<")
                ' Takes the text after action= up to the first space, then strips quotes, spaces
                ' and anything from ">". Example: for action="/unsub.cgi" method=post, the space
                ' is at 13, so the 13 characters give "/unsub.cgi" followed by a space, which
                ' trims to /unsub.cgi. With no later space the length is 0 and the action is
                ' empty.
                intCheck = InStr(strForm, "action=")
                If intCheck > 0 Then
                    strAction = Mid(strForm, intCheck + 7, InStr(Mid(strForm, intCheck + 7), " "))
                    strAction = Replace(strAction, Chr(34), "")
                    strAction = Replace(strAction, "'", "")
                    strAction = Replace(strAction, " ", "")
                    If InStr(strAction, ">") Then
                        strAction = Mid(strAction, 1, InStr(strAction, ">") - 1)
                    End If

                End If

                Dim intI As Integer
                Dim intd As Integer
                For intI = 0 To aryForm.Length - 1

                    ' Submit inputs are matched first and fall through, so they are neither
                    ' collected nor counted. Each type is matched unquoted, single-quoted and
                    ' double-quoted.
                    If InStr(aryForm(intI).ToString, "type=submit") Or InStr(aryForm(intI).ToString, "type='submit'") Or InStr(aryForm(intI).ToString, "type=""submit""") Then
                    ElseIf InStr(aryForm(intI).ToString, "type=hidden") Or InStr(aryForm(intI).ToString, "type='hidden'") Or InStr(aryForm(intI).ToString, "type=""hidden""") Then
                        intd = InStr(aryForm(intI).ToString, "name=")
                        strName = Mid(aryForm(intI).ToString, intd + 5)
                        ' The name ends at the first space, double quote, single quote or ">"
                        ' after the first character. Example: name="sid" value="42"> gives a space
                        ' at 5, and Mid(strName, 1, 5) is "sid" in quotes, which strips to sid.
                        intName = InStr(Mid(strName, 2), " ")
                        If intName = 0 Then
                            intName = InStr(Mid(strName, 2), Chr(34))
                        End If
                        If intName = 0 Then
                            intName = InStr(Mid(strName, 2), "'")
                        End If
                        If intName = 0 Then
                            intName = InStr(Mid(strName, 2), ">")
                        End If
                        If intName = 0 Then
                            intName = InStr(Mid(strName, 2), " ")
                        End If
                        strName = Mid(strName, 1, intName)
                        strName = Replace(strName, Chr(34), "")
                        strName = Replace(strName, "'", "")
                        strName = Replace(strName, " ", "")

                        intd = InStr(aryForm(intI).ToString, "value=")
                        strValue = Mid(aryForm(intI).ToString, intd + 6)
                        intName = InStr(Mid(strValue, 2), Chr(34))
                        If intName = 0 Then
                            intName = InStr(Mid(strValue, 2), "'")
                        End If
                        If intName = 0 Then
                            intName = InStr(Mid(strValue, 2), ">")
                        End If
                        If intName = 0 Then
                            intName = InStr(Mid(strValue, 2), " ")
                        End If

                        strValue = Mid(strValue, 1, intName)

                        strValue = Replace(strValue, Chr(34), "")
                        strValue = Replace(strValue, "'", "")
                        strValue = Replace(strValue, " ", "")

                        ' Stored as name=value. postOptOut splits each entry on the first "="
                        ' only, so values that contain "=" stay whole.
                        aryHidden.Add(strName & "=" & strValue)
                    ElseIf InStr(aryForm(intI).ToString, "type=text") Or InStr(aryForm(intI).ToString, "type='text'") Or InStr(aryForm(intI).ToString, "type=""text""") Then
                        intd = InStr(aryForm(intI).ToString, "name=")
                        strName = Mid(aryForm(intI).ToString, intd + 5)
                        intName = InStr(Mid(strName, 2), Chr(34))
                        If intName = 0 Then
                            intName = InStr(Mid(strName, 2), " ")
                        End If
                        If intName = 0 Then
                            intName = InStr(Mid(strName, 2), "'")
                        End If
                        If intName = 0 Then
                            intName = InStr(Mid(strName, 2), ">")
                        End If
                        strName = Mid(strName, 1, intName)
                        strName = Replace(strName, Chr(34), "")
                        strName = Replace(strName, "'", "")
                        strName = Replace(strName, " ", "")
                        strElementName = strName

                        intCount = intCount + 1
                    ElseIf InStr(aryForm(intI).ToString, "password") Or InStr(aryForm(intI).ToString, "option") Then
                        intCount = intCount + 1
                    End If
                Next

                ' Exactly one fillable field leads to a submission when the page is a removal page
                ' and the row is trusted. Zero fields lead to a submission only if a hidden value
                ' already holds the opt-out address. Two or more fields lead to nothing.
                If intCount = 1 Then
                    If bolRemove = True Then
                        If bolUntrusted = False Then
                            ' "method=get" is searched across the whole page, not just the form,
                            ' and selects GET. Everything else is sent as POST.
                            If InStr(LCase(strData), "method=get") <> Nothing Then
                                Call postOptOut(objRequest, strRealURL, strAction, strElementName, aryHidden, "GET")
                            Else
                                Call postOptOut(objRequest, strRealURL, strAction, strElementName, aryHidden, "POST")
                            End If
                        End If

                    End If

                ElseIf intCount = 0 Then
                    For intPos = 0 To aryHidden.Count - 1
                        ' Both the hidden entries and the searched address are lowercase, so an
                        ' address prefilled in any case still matches.
                        If InStr(aryHidden(intPos), LCase(strOptOutEmail)) > 0 Then
                            bolFound = True
                        End If
                    Next
                    If bolRemove = True And bolFound = True Then
                        If bolUntrusted = False Then
                            If InStr(LCase(strData), "method=get") <> Nothing Then
                                Call postOptOut(objRequest, strRealURL, strAction, strElementName, aryHidden, "GET")
                            Else
                                Call postOptOut(objRequest, strRealURL, strAction, strElementName, aryHidden, "POST")
                            End If
                        End If
                    End If
                End If
            Else
                ' With no form on the page, seeing the opt-out address in the page text is
                ' recorded as a web opt-out (method 2) without posting anything. This branch does
                ' not check bolUntrusted.
                If InStr(strData, LCase(strOptOutEmail)) <> Nothing Then
                    Call recordOptOut(2, strRealURL)
                End If
            End If

        Catch ex As Exception
            DebugWriter("Error EmailProcessor_FindForm", ex.ToString)
        End Try

    End Sub

    Public Sub parseTextData(ByVal display As String)

        Dim aryScreenNames As New ArrayList

        Try

            Dim intScreen As Integer
            Dim intScreenEnd As Integer
            Dim intLastScreen As Integer
            Dim intSpace As Integer
            Dim intQuote As Integer
            Dim intCR As Integer
            Dim intScreenEndFinal As Integer
            Dim intLoop As Integer

            intLoop = 0

            display = LCase(display)
            intScreen = InStr(display, "http://")
            Do While intScreen > 0
                intLoop = intLoop + 1
                Dim strSN As String = Mid(display, intScreen)
                intQuote = InStr(strSN, """")
                intSpace = InStr(strSN, " ")
                ' A double quote that comes before the first space ends the URL there instead.
                If intQuote > 0 And intQuote < intSpace Then
                    intSpace = intQuote
                End If
                intCR = InStr(strSN, Chr(10))
                ' A line feed ends the URL only when it comes before the space or when there is no
                ' space at all. With no space and no line feed, intScreenEnd is 0 and the whole
                ' rest of the text becomes the URL.
                If (intCR > intSpace Or intCR = 0) And Not intSpace = 0 Then
                    intScreenEnd = intSpace
                Else
                    intScreenEnd = intCR
                End If
                Dim strScreen As String
                If intScreenEnd = 0 Then
                    strScreen = strSN
                Else
                    strScreen = Left(strSN, intScreenEnd - 1)
                End If

                Dim StrScreenTemp As String = Replace(strScreen, """", "")
                StrScreenTemp = Replace(StrScreenTemp, "'", "")

                Application.DoEvents()
                Call checkURL(StrScreenTemp)

                intScreen = intScreen + intScreenEnd
                display = Mid(display, intScreen)

                ' When the URL ran to the end of the text, intScreenEnd was 0 and the remaining
                ' text equals that URL, so the loop stops instead of checking it again. intLoop is
                ' incremented before checkURL, so at most 101 URLs are checked per message.
                If Replace(Replace(display, Chr(34), ""), "'", "") = StrScreenTemp Then
                    intScreen = Nothing
                ElseIf intLoop > 100 Then
                    intScreen = Nothing
                Else
                    intScreen = InStr(display, "http://")
                End If

            Loop
        Catch ex As Exception
            DebugWriter("Error EmailProcessor_ParseTextData", ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Resolves the form action against the page's address, builds a URL-encoded body from the
    ''' opt-out address and the hidden fields, and sends it as GET or POST. A completed response is
    ''' counted and recorded as a web opt-out.
    ''' </summary>
    Public Sub postOptOut(ByVal objRequest As WebRequest, ByVal strURL As String, ByVal strAction As String, ByVal strInput As String, ByVal aryHiddenList As ArrayList, ByVal strMethod As String)

        Dim objASCII As System.Text.ASCIIEncoding = New System.Text.ASCIIEncoding
        Dim objHTTPRequest As HttpWebRequest
        Dim strPostData As String
        Dim intLoop As Integer
        Dim intPortLoc As Integer
        Dim strRequestHost As String
        Dim strPostURL As String
        Dim objHTTPReply As HttpWebResponse

        Try

            ' Address is the URI the page came from, after any redirect.
            Dim objPageUri As Uri = CType(objRequest, HttpWebRequest).Address
            strRequestHost = objPageUri.Host

            ' A non-default port is kept as host:port so that the URLs built below reach the same
            ' server.
            If objPageUri.Port <> 80 Then
                strRequestHost = strRequestHost & ":" & objPageUri.Port
            End If

            If InStr(LCase(strAction), "http:") <> Nothing Or InStr(LCase(strAction), "https:") <> Nothing Then
                strPostURL = strAction
            ElseIf Left(strAction, 1) = "/" Then
                intPortLoc = InStr(strRequestHost, "/")
                strPostURL = "http://" & strRequestHost & strAction
            ElseIf Left(strAction, 3) = "../" Then
                strPostURL = "http://" & strRequestHost & Replace(strAction, "..", "")
            ElseIf strAction = "" Then
                strPostURL = Replace(LCase(strRequestHost), "http://", "")
                strPostURL = "http://" & strPostURL

            Else
                Dim strPost As String
                strPost = Mid(objPageUri.LocalPath, 1, InStrRev(objPageUri.LocalPath, "/"))
                strPostURL = "http://" & strRequestHost & strPost & strAction
            End If

            ' Without a text field name, strPostData stays Nothing, so the body starts with the
            ' "&" added by the first hidden field.
            If strInput <> "" Then
                strPostData = strInput & "=" & HttpUtility.UrlEncode(strOptOutEmail)
            End If

            For intLoop = 0 To aryHiddenList.Count - 1
                ' The limit of 2 splits only at the first "=", so the value part stays whole.
                Dim aryHiddenField() As String = Split(aryHiddenList(intLoop), "=", 2)
                strPostData = strPostData & "&" & aryHiddenField(0) & "=" & HttpUtility.UrlEncode(aryHiddenField(1))
            Next

            ' ContentLength below uses the character count, which equals the byte count only while
            ' every character of strPostData is ASCII.
            Dim bPostData() As Byte = objASCII.GetBytes(strPostData)

            Select Case strMethod
                Case "GET"
                    strPostURL = strPostURL & "?" & strPostData
                    objHTTPRequest = HttpWebRequest.Create(strPostURL)
                    objHTTPRequest.Method = "GET"
                Case "POST"
                    objHTTPRequest = HttpWebRequest.Create(strPostURL)
                    objHTTPRequest.Method = "POST"
                    objHTTPRequest.ContentType = "application/x-www-form-urlencoded"
                    objHTTPRequest.ContentLength = strPostData.Length
                    Dim objHTTPStream As Stream = objHTTPRequest.GetRequestStream()
                    objHTTPStream.Write(bPostData, 0, bPostData.Length)
                    objHTTPStream.Close()
            End Select

            ' The response is read to the end and closed without being examined. Any reply that
            ' does not throw is therefore counted and recorded.
            objHTTPReply = CType(objHTTPRequest.GetResponse(), HttpWebResponse)
            Dim objHTTPStream1 As Stream = objHTTPReply.GetResponseStream()
            Dim objHTTPRead As StreamReader = New StreamReader(objHTTPStream1)
            Dim strReadData As String = objHTTPRead.ReadToEnd
            objHTTPStream1.Close()
            objHTTPRead.Close()

            Dim intCountProcessed As Integer = CInt(getRegSetting("OptOutsPosted"))
            intCountProcessed = intCountProcessed + 1
            Call saveRegSetting("OptOutsPosted", intCountProcessed)
            ' recordOptOut strips the query string, so the parameters of a GET submission are not
            ' stored with the record.
            Call recordOptOut(2, strPostURL)

            Application.DoEvents()
        Catch ex As Exception
            DebugWriter("Error EmailProcessor_PostOptOut", ex.ToString)
            If Not objHTTPReply Is Nothing Then
                objHTTPReply.Close()
            End If

        End Try

    End Sub

    ''' <summary>
    ''' Sends a "REMOVE" mail from the current opt-out address to the given address through the
    ''' form's SMTP component. It then bumps the OptOutsPosted counter and records an email opt-out
    ''' (method 1).
    ''' </summary>
    Public Sub postOptOutEmail(ByVal strEmailTo As String)

        Dim strResponse As String
        Dim intPort As Integer
        Dim strNewOptOut As String

        Try

            objForm.m_oSmtp.RegisterKey = "YOUR-SMTP-REGISTER-KEY"
            objForm.m_oSmtp.SSL_registerkey = ""

            objForm.m_oSmtp.Reset()

            objForm.m_oSmtp.FromAddr = strOptOutEmail
            objForm.m_oSmtp.ServerAddr = ""
            objForm.m_oSmtp.Subject = "REMOVE"
            objForm.m_oSmtp.BodyText = "REMOVE"
            objForm.m_oSmtp.AddRecipient(strEmailTo, strEmailTo, 0)
            objForm.m_oSmtp.UserName = ""
            objForm.m_oSmtp.Password = ""
            objForm.m_oSmtp.Asynchronous = 1 '1 asynchronous 0=synchronous

            objForm.m_oSmtp.SendMail()

            Dim intCountProcessed As Integer = CInt(getRegSetting("OptOutsPosted"))
            intCountProcessed = intCountProcessed + 1
            Call saveRegSetting("OptOutsPosted", intCountProcessed)
            Call recordOptOut(1, strEmailTo)

            Application.DoEvents()

        Catch ex As Exception
            DebugWriter("Error EmailProcessor_PostOptOutEmail", ex.ToString)
        End Try

    End Sub
    ''' <summary>
    ''' Runs one batch. When the machine reports a connection, it fetches the opt-outs for the saved
    ''' member and address and processes them. setRunningStatus is called on both the success and
    ''' the error path.
    ''' </summary>
    Public Sub getNotificationsToProcess()

        Try
            Application.DoEvents()
            If isUserConnectedToInternet() Then
                ' MaxOptOut defaults to 1 when the setting is missing. IIf evaluates both of its
                ' arguments before choosing one.
                dstOptOut = objOpt.getOptOutsToProcessByMemberID(CInt(getRegSetting("MemberID")), CStr(getRegSetting("EmailAddress")), IIf(IsNothing(getRegSetting("MaxOptOut")), 1, getRegSetting("MaxOptOut")))
                Call processEmail()
            End If

            objForm.setRunningStatus()

            Application.DoEvents()

        Catch ex As Exception
            objForm.setRunningStatus()
            Application.DoEvents()
            DebugWriter("Error EmailProcessor_getNotificationsToProcess", ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Looks for the first mailto link in one of three forms, checked in order: "&lt;mailto:", "
    ''' mailto:" and a quoted mailto. Each prefix is 8 characters, so the text after it starts the
    ''' address. Only that first match is examined.
    ''' </summary>
    Public Sub checkForEmailOptOut(ByVal display As String)
        Try

            Dim intOptOut As Integer = InStr(display, "<mailto:")
            If intOptOut = 0 Then
                intOptOut = InStr(display, " mailto:")
            End If
            If intOptOut = 0 Then
                intOptOut = InStr(display, """mailto:")
            End If
            If intOptOut > 0 Then
                Dim strMail As String
                Dim strCheck As String

                strMail = LCase(Mid(display, intOptOut + 8))

                ' The keywords are searched across the rest of the message after the link, not
                ' only in the address.
                If InStr(strMail, "unsubscribe") Or InStr(strMail, "delete") Or InStr(strMail, "remove") Or InStr(strMail, "optout") Then
                    Dim intFirstQuote As Integer = InStr(strMail, Chr(34))
                    Dim intFirstSpace As Integer = InStr(strMail, " ")
                    Dim intGreaterThan As Integer = InStr(strMail, (">"))
                    Dim intGoodstuff As Integer
                    If intFirstQuote > 0 And intFirstQuote < intFirstSpace Then
                        intGoodstuff = intFirstQuote
                    Else
                        intGoodstuff = intFirstSpace
                    End If
                    If intGreaterThan > 0 And intGreaterThan < intGoodstuff Then
                        intGoodstuff = intGreaterThan
                    End If
                    Dim strEmailTemp As String
                    ' With no space and no ">" after the address, intGoodstuff is 0 and Mid
                    ' receives -1 and throws. The Catch logs this.
                    strEmailTemp = Mid(strMail, 1, intGoodstuff - 1)
                    Dim intQuestion As Integer = InStr(strEmailTemp, ("?"))
                    If intQuestion > 0 Then
                        strEmailTemp = Mid(strEmailTemp, 1, intQuestion - 1)
                    End If
                    strCheck = Replace(strEmailTemp, Chr(34), "")
                    strCheck = Replace(strCheck, "'", "")

                    If InStr(strCheck, "@") <> Nothing Then
                        If bolUntrusted = False Then
                            Call postOptOutEmail(strCheck)
                        End If
                    End If
                End If


            End If
        Catch ex As Exception
            DebugWriter("Error EmailProcessor_checkForEmailOptOut", ex.ToString)
        End Try


    End Sub

    ''' <summary>
    ''' Reports one opt-out to the service and marks the current row as handled. Method 1 is used
    ''' for emailed removals and method 2 for web ones.
    ''' </summary>
    Public Sub recordOptOut(ByVal intMethodID As Integer, ByVal strOptOutLink As String)

        Try

            ' Only the part before "?" is reported, so query parameters such as the encoded
            ' address are left out of the record.
            Dim intQuestion As Integer = InStr(strOptOutLink, ("?"))
            If intQuestion > 0 Then
                strOptOutLink = Mid(strOptOutLink, 1, intQuestion - 1)
            End If

            Call objOpt.recordOptOut(mintViolationToProcessID, intMethodID, strOptOutLink)
            ' Set only after the service call returns. If the call throws, the flag is unchanged
            ' and processEmail may still try the mailto route for this row.
            bolOptOutPosted = True

        Catch ex As Exception
            DebugWriter("Error EmailProcessor_recordOptOut", ex.ToString)

        End Try

    End Sub

    ''' <summary>
    ''' Returns the result of InternetGetConnectedStateEx, called with a 513-character buffer and a
    ''' length of 512. If an exception occurs, it is logged and the function returns the Boolean
    ''' default, False, so no batch is fetched.
    ''' </summary>
    Private Function isUserConnectedToInternet() As Boolean

        Dim isConnected As Boolean
        Dim dwFlags As Long
        Dim retVal As Long

        Try

            Dim strAddr As String = New String(vbNullChar, 512 + 1)
            Dim bolResult As Boolean = InternetGetConnectedStateEx(dwFlags, strAddr, 512, 0)

            retVal = InStr(strAddr, vbNullChar)
            If bolResult Then
                isConnected = True
            Else
                isConnected = False
            End If

            Return isConnected
        Catch ex As Exception
            DebugWriter("Error EmailProcessor_isuserconnectedtointernet", ex.ToString)
        End Try

    End Function
End Class
