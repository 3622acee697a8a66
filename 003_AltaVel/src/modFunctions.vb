Imports System.Text.RegularExpressions

''' <summary>
''' AltaVel's own part of modFunctions: what the control panel uses beyond 005's module, which is
''' compiled into AltaVel as a link.
''' </summary>
Partial Module modFunctions

    ''' <summary>
    ''' The URI list (table 0 with a "URI" column) each new Outlook Express message is checked
    ''' against. Nothing until a list has been loaded.
    ''' </summary>
    Public mobjdstViolators As DataSet

    ''' <summary>
    ''' The lead source number the trial came from, kept in the "TrialSource" setting. Nothing when
    ''' the setting is absent.
    ''' </summary>
    Public Function getTrialSource() As String
        Return getRegSetting("TrialSource")
    End Function

    Public Declare Function InternetGetConnectedStateEx Lib "wininet.dll" (ByRef lpdwFlags As Integer, ByVal lpszConnectionName As String, ByVal dwNameLen As Integer, ByVal dwReserved As Integer) As Boolean

    ''' <summary>
    ''' The Outlook Express counterpart of 005's Cleanser.cleanseSingleItem, on one message's raw
    ''' text (headers, a blank line, the body). Same checks in the same order, each running only
    ''' while nothing has matched: whitelisted sender (skips them all), SafeSendersOnly,
    ''' OnlyConfiguredEmail, the URI list in the body, the header rules of CheckHeaders, the
    ''' BlackList. Same counters: SpamFound for spam, MessagesProcessed for every message. Returns
    ''' the message, its Subject marked "[SPAM] " when it is spam; on an error (no URI list loaded,
    ''' for one) it is logged and the message comes back unchanged and uncounted.
    ''' </summary>
    Public Function cleanseSingleItem(ByVal strData As String, ByRef bolSpam As Boolean) As String
        Dim lngI As Integer
        Dim iRuleCount As Integer
        Dim lngSpamCount As Integer

        Try
            Dim strHeaders As String = strData
            Dim strBody As String = ""
            Dim strFromAddress As String = ""
            Dim strList As String
            Dim strAddress As String

            bolSpam = False
            iRuleCount = mobjdstViolators.Tables(0).Rows.Count - 1

            Dim objBreak As Match = Regex.Match(strData, "\r?\n\r?\n")
            If objBreak.Success Then
                strHeaders = strData.Substring(0, objBreak.Index)
                strBody = strData.Substring(objBreak.Index + objBreak.Length)
            End If
            ' Lowercased because it is compared with lowercased rule URIs, as in cleanseData.
            strBody = LCase(strBody)
            If getHeaderAddresses(strHeaders, "From").Count > 0 Then
                strFromAddress = getHeaderAddresses(strHeaders, "From")(0)
            End If

            ' Whitelist: a case-insensitive substring test against the whole stored list.
            strList = getRegSetting("WhiteList")
            If strFromAddress = "" Or strList = "" OrElse InStr(LCase(strList), LCase(strFromAddress)) = 0 Then
                If getRegSetting("SafeSendersOnly") = "True" Then
                    bolSpam = True
                End If
                If bolSpam = False And getRegSetting("OnlyConfiguredEmail") = "True" Then
                    ' Not spam when any To or Cc address equals EmailAddress or an entry of
                    ' SeconaryEmailList, compared without case and in full.
                    bolSpam = True
                    strList = getRegSetting("SeconaryEmailList")
                    Dim colRecipients As ArrayList = getHeaderAddresses(strHeaders, "To")
                    colRecipients.AddRange(getHeaderAddresses(strHeaders, "Cc"))
                    For Each strAddress In colRecipients
                        If UCase(strAddress) = UCase(getRegSetting("EmailAddress")) Then bolSpam = False
                        If strList <> "" Then
                            For Each strEntry As String In strList.Split("^")
                                If UCase(strAddress) = UCase(strEntry) Then bolSpam = False
                            Next
                        End If
                    Next
                End If
                If bolSpam = False Then
                    For lngI = 0 To iRuleCount
                        If InStr(strBody, LCase(mobjdstViolators.Tables(0).Rows(lngI).Item("URI"))) > 0 Then
                            bolSpam = True
                            Exit For
                        End If
                    Next
                End If
                If bolSpam = False Then
                    bolSpam = checkHeaderText(strHeaders)
                End If
                If bolSpam = False Then
                    ' BlackList: the sender anywhere in the list, else any entry in the body.
                    strList = getRegSetting("BlackList")
                    If strList = "" Then
                        bolSpam = False
                    ElseIf InStr(LCase(strList), LCase(strFromAddress)) Then
                        bolSpam = True
                    Else
                        For Each strEntry As String In strList.Split("^")
                            If InStr(strBody, LCase(strEntry)) Then bolSpam = True
                        Next
                    End If
                End If
                If bolSpam Then
                    lngSpamCount = getRegSetting("SpamFound")
                    lngSpamCount = lngSpamCount + 1
                    saveRegSetting("SpamFound", lngSpamCount)

                    Dim objSubject As Match = Regex.Match(strHeaders, "^Subject:[ \t]*", RegexOptions.Multiline Or RegexOptions.IgnoreCase)
                    If objSubject.Success Then
                        strData = strData.Insert(objSubject.Index + objSubject.Length, "[SPAM] ")
                    Else
                        strData = "Subject: [SPAM] " & vbCrLf & strData
                    End If
                End If
            End If

            lngSpamCount = getRegSetting("MessagesProcessed")
            lngSpamCount = lngSpamCount + 1
            saveRegSetting("MessagesProcessed", lngSpamCount)

            Return strData
        Catch ex As Exception
            DebugWriter("Error modFunctions_cleanseSingleItem", ex.ToString)
            Return strData
        End Try
    End Function

    ''' <summary>
    ''' The addresses of one header (folded lines joined, several headers of that name together):
    ''' the part inside angle brackets, or else the whole trimmed entry between commas.
    ''' </summary>
    Private Function getHeaderAddresses(ByVal strHeaders As String, ByVal strName As String) As ArrayList
        Dim colAddresses As New ArrayList
        Dim strValue As String = ""
        Dim bolInHeader As Boolean
        For Each strLine As String In Split(Replace(strHeaders, vbCr, ""), vbLf)
            If bolInHeader And (Left(strLine, 1) = " " Or Left(strLine, 1) = vbTab) Then
                strValue = strValue & strLine
            Else
                bolInHeader = LCase(Left(strLine, Len(strName) + 1)) = LCase(strName) & ":"
                If bolInHeader Then strValue = strValue & "," & Mid(strLine, Len(strName) + 2)
            End If
        Next
        For Each strAddress As String In strValue.Split(","c)
            If InStr(strAddress, "<") > 0 Then strAddress = Split(Split(strAddress, "<")(1), ">")(0)
            If Trim(strAddress) <> "" Then colAddresses.Add(Trim(strAddress))
        Next
        Return colAddresses
    End Function

    ''' <summary>
    ''' The header rules of CheckHeaders on raw header text: True when Message-ID, To, From or Date
    ''' is missing, or one of the first three has no "@". Only the last of each header counts, and
    ''' Message-ID takes one continuation line that has no colon. Empty headers give False.
    ''' </summary>
    Private Function checkHeaderText(ByVal strHeaders As String) As Boolean
        Dim headers As New System.IO.StringReader(UCase(strHeaders))
        Dim strLine As String = headers.ReadLine()
        Dim strMessageID As String, strTo As String, strFrom As String, strDate As String
        Do Until IsNothing(strLine)
            If Left(strLine, 11) = "MESSAGE-ID:" Then
                strMessageID = strLine
                strLine = headers.ReadLine()
                If InStr(strLine, ":") = 0 Then
                    strMessageID = strMessageID & strLine
                    strLine = headers.ReadLine()
                End If
                Continue Do
            ElseIf Left(strLine, 3) = "TO:" Then
                strTo = strLine
            ElseIf Left(strLine, 5) = "FROM:" Then
                strFrom = strLine
            ElseIf Left(strLine, 5) = "DATE:" Then
                strDate = strLine
            End If
            strLine = headers.ReadLine()
        Loop
        If strHeaders = "" Then Return False
        Return strMessageID = "" OrElse InStr(strMessageID, "@") = 0 OrElse strTo = "" OrElse InStr(strTo, "@") = 0 _
            OrElse strFrom = "" OrElse InStr(strFrom, "@") = 0 OrElse strDate = ""
    End Function

End Module
