Imports System
Imports System.IO
Imports System.Drawing
Imports System.Windows.Forms
Imports Microsoft.Win32

''' <summary>
''' Shared helpers for the add-in. Settings live in HKCU under Software\SellaRa, and the blocklist
''' is kept there as one "^"-separated string.
''' </summary>
Module modFunctions

    ''' <summary>
    ''' Gates all file logging in DebugWriter; it starts False, so nothing is written until a caller
    ''' sets it.
    ''' </summary>
    Public m_blnWriteDiagnostics As Boolean

    ''' <summary>
    ''' Creates the SellaRa key on first use, so a save works even before any setting exists.
    ''' Failures are logged, not raised.
    ''' </summary>
    Public Sub saveRegSetting(ByVal strSubKey As String, _
    ByVal strValue As Object)
        Try
            Dim CUKey As RegistryKey = Registry.CurrentUser.OpenSubKey("Software", True)
            Dim mySubKey As RegistryKey = CUKey.CreateSubKey("SellaRa")
            ' SetValue picks the registry value kind from the runtime type of strValue, so a
            ' String is stored as text and an Integer as a DWORD.
            mySubKey.SetValue(strSubKey, strValue)
        Catch ex As Exception
            DebugWriter("Error saveRegSetting", ex.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' Returns the raw registry value, or Nothing when the value is absent; if the SellaRa key does
    ''' not exist, OpenSubKey gives Nothing, GetValue then throws, and the catch logs it and leaves
    ''' the result as Nothing.
    ''' </summary>
    Public Function getRegSetting(ByVal strSubKey As String)
        Try
            Dim myKey As RegistryKey = Registry.CurrentUser
            myKey = myKey.OpenSubKey("Software\SellaRa", True)
            Dim objReg = myKey.GetValue(strSubKey)
            getRegSetting = objReg
        Catch ex As Exception
            DebugWriter("Error getRegSetting", ex.ToString())
        End Try
    End Function


    ''' <summary>
    ''' Returns the folder of the running assembly with a trailing separator, so callers can append
    ''' a file name directly; for a location of C:\a\b.dll the result is "C:\a\". On an exception
    ''' the result is Nothing.
    ''' </summary>
    Public Function getExePath()
        Dim lngRtn As Integer
        Dim strPath As String
        Dim objAssembly As Reflection.Assembly
        Try
            objAssembly = System.Reflection.Assembly.GetExecutingAssembly()
            strPath = objAssembly.Location
            lngRtn = InStrRev(strPath, Path.DirectorySeparatorChar)
            If lngRtn > 0 Then
                getExePath = Left(strPath, lngRtn)
            Else
                ' With no separator in the location, a backslash is appended so callers still get
                ' a usable prefix.
                getExePath = strPath + "\"
            End If
        Catch ex As Exception
            DebugWriter("Error getExePath", ex.ToString())
        End Try
    End Function


    ''' <summary>
    ''' Appends one tab-separated line (time, source, message) to sellara.log beside the assembly.
    ''' The Finally closes the file even if the write fails.
    ''' </summary>
    Public Sub DebugWriter(ByVal strSource As String, Optional ByVal strMessage As String = "")
        ' The log file is opened only when diagnostics are on, which keeps the disabled path free
        ' of file access.
        If m_blnWriteDiagnostics Then
            Dim iostream As StreamWriter
            Dim strFile As String = getExePath()
            iostream = New StreamWriter(strFile & "sellara.log", True)
            Try
                Dim strLogMessage As String = Now.ToString() & vbTab & strSource & vbTab & _
                    strMessage
                iostream.WriteLine(strLogMessage)
            Finally
                iostream.Close()
            End Try
        End If
    End Sub


    Public Sub showControlPanel(ByVal strFunction As String)
        Dim objProcess As New Process()
        ' Starts AltaVel.exe from the assembly's folder, passing strFunction as its command line.
        objProcess.Start(getExePath() & "AltaVel.exe", strFunction)
    End Sub

    ''' <summary>
    ''' Loads an icon embedded as a manifest resource; strIcon must be the full resource name. If no
    ''' such resource exists, the stream is Nothing, the reader constructor throws, and the function
    ''' returns Nothing after logging.
    ''' </summary>
    Public Function getRawIcon(ByVal strIcon As String) As Icon
        Try
            Dim objAssembly As System.Reflection.Assembly
            objAssembly = System.Reflection.Assembly.GetExecutingAssembly()
            Dim iconStream As Stream = objAssembly.GetManifestResourceStream(strIcon)
            Dim iconStreamReader As New StreamReader(iconStream)
            getRawIcon = New Icon(iconStreamReader.BaseStream)
        Catch ex As Exception
            DebugWriter("Error modFunctions_GetIcon", ex.ToString())
        End Try
    End Function


    ''' <summary>
    ''' Prefers the HTML body and falls back to the plain-text body when the HTML body is empty or
    ''' cannot be read; any failure creating or binding the wrapper returns "".
    ''' </summary>
    Public Function GetBody(ByVal objMsg) As String
        Dim objSafeItem As Object
        Dim strBody As String
        Dim strHtmlBody As String
        Try
            objSafeItem = CreateObject("Redemption.SafeMailItem")
            objSafeItem.Item = objMsg
            Try
                If objSafeItem.HTMLBody <> "" Then
                    strHtmlBody = objSafeItem.HTMLBody
                    objSafeItem = Nothing
                    GetBody = strHtmlBody
                    Exit Function
                Else
                    strBody = objSafeItem.Body
                    objSafeItem = Nothing
                    GetBody = strBody
                    Exit Function
                End If
            Catch ex As Threading.ThreadAbortException
                objSafeItem = Nothing
            Catch ex As Exception
                ' A failure reading HTMLBody is treated as recoverable, so the plain Body is read
                ' instead; if that read also throws, the outer handler returns "".
                DebugWriter("Error SellaRaAddIn_GetBody", "Cannot get HTML Body.  Attempting to retrieve Body")
                strBody = objSafeItem.Body
                objSafeItem = Nothing
                GetBody = strBody
            End Try
        Catch ex As Exception
            DebugWriter("Error SellaRaAddIn_GetBody", ex.ToString())
            objSafeItem = Nothing
            GetBody = ""
        End Try
    End Function

    ''' <summary>
    ''' True when AltaVel.exe is missing from the assembly's folder, so the caller can treat its
    ''' absence as the signal to remove the toolbar.
    ''' </summary>
    Public Function RemoveToolbar() As Boolean
        If Not File.Exists(getExePath() & "AltaVel.exe") Then
            Return True
        Else
            Return False
        End If
    End Function

    Public Sub deleteStartUpReg()
        Dim myKey As RegistryKey = Registry.CurrentUser
        myKey = myKey.OpenSubKey("Software\\Microsoft\\Office\\Outlook\\Addins", True)
        ' Removes the TormeFen.Connect registration and all of its subkeys; there is no Try, so a
        ' missing key raises to the caller.
        myKey.DeleteSubKeyTree("TormeFen.Connect")
    End Sub

    ''' <summary>
    ''' Picks the recipient address that matches an entry in the "^"-separated SeconaryEmailList
    ''' setting, and otherwise returns the EmailAddress setting; the same fallback is used when
    ''' anything throws.
    ''' </summary>
    Public Function getToAddress(ByVal objMsg) As Object
        Dim objPR As Object
        Dim h As Integer
        Dim objSafeItem As Object
        Dim objRecip As Object
        Dim objRecipField As Object
        Dim strSecondaryEmailList As String
        Dim strLastMatch As String
        Try
            objSafeItem = CreateObject("Redemption.SafeMailItem")
            objSafeItem.Item = objMsg

            ' Check if email is in secondaryemaillist
            strSecondaryEmailList = getRegSetting("SeconaryEmailList")
            Dim recipCount As Integer = objSafeItem.Recipients.Count
            ' Each recipient is checked in turn, and a later match overwrites an earlier one, so
            ' the last matching recipient wins.
            For Each objRecip In objSafeItem.Recipients
                ' Three property tags are tried in order, and the first one that yields a value is
                ' used; if all three are Nothing, the comparison below finds no match for that
                ' recipient.
                objPR = &H39FE001E
                objRecipField = objRecip.fields(objPR)
                If Not objRecipField Is Nothing Then
                Else
                    objPR = &H403E001E
                    objRecipField = objRecip.fields(objPR)
                    If Not objRecipField Is Nothing Then
                    Else
                        objPR = &H3003001E
                        objRecipField = objRecip.fields(objPR)
                    End If
                End If
                If strSecondaryEmailList <> "" Then
                    ' The list is split once per recipient; an entry must equal the recipient
                    ' field exactly to count as a match.
                    Dim Emails() As String = strSecondaryEmailList.Split("^")
                    For h = 0 To Emails.Length - 1
                        If objRecipField = Emails(h) Then
                            strLastMatch = objRecipField
                        End If
                    Next
                End If
            Next
            objSafeItem = Nothing
            If strLastMatch <> "" Then
                getToAddress = strLastMatch
                Exit Function
            Else
                getToAddress = getRegSetting("EmailAddress")
                Exit Function
            End If
        Catch ex As Exception
            objSafeItem = Nothing
            getToAddress = getRegSetting("EmailAddress")
            Exit Function
        End Try
    End Function

    ''' <summary>
    ''' Builds "[Subject:…][Headers:…]" and leaves out either part whose field is Nothing; if both
    ''' are absent, the result is Nothing rather than "", and any exception gives "".
    ''' </summary>
    Public Function GetSubjectAndHeaders(ByVal objMsg) As String
        Dim objSafeItem As New Object
        Dim objPRHeaders As Object
        Dim objPRSubject As Object
        Dim strSubject As String
        Dim strHeader As String
        Dim ret As String
        Try
            objSafeItem = CreateObject("Redemption.SafeMailItem")
            objPRSubject = &H37001E
            objPRHeaders = &H7D001E
            objSafeItem.Item = objMsg
            strSubject = objSafeItem.Fields(objPRSubject)
            If Not IsNothing(strSubject) Then
                ret = "[Subject:" & strSubject & "]"
            End If
            strHeader = objSafeItem.Fields(objPRHeaders)
            If Not IsNothing(strHeader) Then
                ret = ret & "[Headers:" & strHeader & "]"
            End If
            objSafeItem = Nothing
            GetSubjectAndHeaders = ret
        Catch ex As Exception
            objSafeItem = Nothing
            GetSubjectAndHeaders = ""
        End Try
    End Function

    Public Sub parseTextData(ByVal display As String)
        Dim arrDomains As New ArrayList
        Dim lngSpacePosition As Integer
        Dim lngSpacePosition2 As Integer
        Dim lngEndPosition As Integer
        Dim lngStartPosition As Integer
        Dim lngStringPosition As Integer
        Try
            Dim lngMaxLoopIterations As Integer = 0
            display = LCase(display)
            lngStartPosition = InStr(display, "http://")
            Do While lngStartPosition > 0
                lngMaxLoopIterations = lngMaxLoopIterations + 1
                Dim strURLString As String = Mid(display, lngStartPosition)
                lngSpacePosition2 = InStr(strURLString, """")
                lngSpacePosition = InStr(strURLString, " ")
                ' A double quote is used as the end only when it comes before the first space;
                ' when there is no space at all, the quote is ignored.
                If lngSpacePosition2 > 0 And lngSpacePosition2 < lngSpacePosition Then lngSpacePosition = lngSpacePosition2
                lngStringPosition = InStr(strURLString, vbLf)
                ' The link ends at the space or quote unless a line feed comes first; with no
                ' space, quote or line feed, the end is 0 and the rest of the text is taken.
                If (lngStringPosition > lngSpacePosition And lngSpacePosition <> 0) Or lngStringPosition = 0 Then
                    lngEndPosition = lngSpacePosition
                Else
                    lngEndPosition = lngStringPosition
                End If

                Dim strTempDomain As String
                If lngEndPosition = 0 Then
                    strTempDomain = strURLString
                Else
                    strTempDomain = Left(strURLString, lngEndPosition - 1)
                End If
                Dim strDomain As String = Replace(strTempDomain, """", "")
                strDomain = Replace(strDomain, "'", "")
                strDomain = Replace(strDomain, vbLf, "")
                strDomain = Replace(strDomain, vbCr, "")
                strDomain = Mid(strDomain, 8)

                Dim intSlashPosition As Integer = InStr(strDomain, "/")
                If intSlashPosition > 0 Then
                    strDomain = Left(strDomain, intSlashPosition - 1)
                End If

                intSlashPosition = InStr(strDomain, "?")
                If intSlashPosition > 0 Then
                    strDomain = Left(strDomain, intSlashPosition - 1)
                End If

                getAdvertisedDomains(strDomain)
                ' Moves past the link just read, so the next InStr finds the following one.
                lngStartPosition = lngStartPosition + lngEndPosition
                display = Mid(display, lngStartPosition)
                ' Stops when the remaining text, with quotes removed, is just the host itself, and
                ' also stops once more than 100 links have been processed, which caps the loop at
                ' 101 passes.
                If Replace(Replace(display, """", ""), "'", "") = strDomain Then
                    lngStartPosition = 0
                ElseIf lngMaxLoopIterations > 100 Then
                    lngStartPosition = 0
                Else
                    lngStartPosition = InStr(display, "http://")
                End If
            Loop
        Catch ex As Exception
            DebugWriter("Error SellaRaAddIn_ParseTextData", ex.ToString())
        End Try
    End Sub

    Public Sub getAdvertisedDomains(ByVal strURL As String)
        If strURL.LastIndexOf("http://") <> -1 Then
            strURL = Mid(strURL, strURL.LastIndexOf("http://") + 1)
        ElseIf InStr(strURL, "@") <> 0 Then
            'check for username/password:
            strURL = Mid(strURL, strURL.LastIndexOf("@") + 2)
        End If
        Try
            ' Text without a dot splits into one part and is never recorded.
            Dim splitUrl As String() = strURL.Split(".")

            If splitUrl.Length >= 2 Then
                ' temporarily remove decimal to try to test for whole numbers ie 123.45
                If Not IsNumeric(Replace(strURL, ".", "")) Then
                    Dim strSubDomain As String = splitUrl(splitUrl.Length - 2) & "." & splitUrl(splitUrl.Length - 1)
                    strURL = strSubDomain
                End If
                'write back last part
                ' lets not log a zillion urls 5 chars or less are usually poorly formated ie http://20.0
                If Len(strURL) > 5 Then
                    addToBlacklist(strURL)
                End If
            End If



        Catch
            Console.WriteLine("Failed to get and record URI")
        End Try
    End Sub

    ''' <summary>
    ''' Returns True when the headers look malformed: a Message-ID, To or From line is missing or
    ''' has no "@", or there is no Date line. It returns False when the headers are empty, when all
    ''' checks pass, or when parsing throws.
    ''' </summary>
    Public Function CheckHeaders(ByVal objMailItem) As Object
        Dim strHeaders As String = GetHeaders(objMailItem)
        ' Upper-casing makes the prefix tests below match header names regardless of their case.
        strHeaders = UCase(strHeaders)
        Dim headers As New System.IO.StringReader(strHeaders)
        Try
            Dim strLine As String
            strLine = headers.ReadLine()
            Dim strReturnPath As String
            Dim strFrom As String
            Dim strTo As String
            Dim strDate As String
            Dim strMessageID As String
            While True
                If IsNothing(strLine) Then Exit While
                If Left(strLine, 11) = "MESSAGE-ID:" Then
                    strMessageID = strLine
                    strLine = headers.ReadLine()
                    ' A Message-ID folded onto a second line is joined when that next line has no
                    ' colon; only one continuation line is joined.
                    If InStr(strLine, ":") = 0 Then
                        strMessageID = strMessageID & strLine
                        strLine = headers.ReadLine()
                    End If
                ElseIf Left(strLine, 3) = "TO:" Then
                    strTo = strLine
                    strLine = headers.ReadLine()
                ElseIf Left(strLine, 5) = "FROM:" Then
                    strFrom = strLine
                    strLine = headers.ReadLine()
                ElseIf Left(strLine, 12) = "RETURN-PATH:" Then
                    strReturnPath = strLine
                    strLine = headers.ReadLine()
                ElseIf Left(strLine, 5) = "DATE:" Then
                    strDate = strLine
                    strLine = headers.ReadLine()
                Else
                    strLine = headers.ReadLine()
                End If
            End While

            ' An empty header block means the message cannot be judged, so it is not flagged;
            ' unset strings compare equal to "" here, so a missing header counts as empty.
            If strHeaders = "" Then
                CheckHeaders = False
                Exit Function
            ElseIf strMessageID = "" Then
                CheckHeaders = True
                Exit Function
            ElseIf InStr(strMessageID, "@") = 0 Then
                CheckHeaders = True
                Exit Function
            ElseIf strTo = "" Then
                CheckHeaders = True
                Exit Function
            ElseIf InStr(strTo, "@") = 0 Then
                CheckHeaders = True
                Exit Function
            ElseIf strFrom = "" Then
                CheckHeaders = True
                Exit Function
            ElseIf InStr(strFrom, "@") = 0 Then
                CheckHeaders = True
                Exit Function
            ElseIf strDate = "" Then
                CheckHeaders = True
                Exit Function
            End If
            CheckHeaders = False
            Exit Function
        Catch ex As Exception
            CheckHeaders = False
            Exit Function
        End Try
    End Function


    ''' <summary>
    ''' Reads the transport header property through the wrapper and then runs the MAPIUtils Cleanup
    ''' step before returning; "" is returned on any failure.
    ''' </summary>
    Public Function GetHeaders(ByVal objMsg) As String
        Dim strHeader As String
        Dim strValue As String
        Dim objSafeItem As New Object
        Try
            objSafeItem = CreateObject("Redemption.SafeMailItem")
            Dim objPRHeaders = &H7D001E
            Dim objPRSubject = &H37001E
            objSafeItem.Item = objMsg
            strHeader = objSafeItem.Fields(objPRHeaders)
            strValue = strHeader
            objSafeItem = Nothing
            Dim objMapiUtils As Object
            objMapiUtils = CreateObject("Redemption.MAPIUtils")
            objMapiUtils.Cleanup()
            objMapiUtils = Nothing
            GetHeaders = strValue
            Exit Function
        Catch ex As Exception
            objSafeItem = Nothing
            GetHeaders = ""
            Exit Function
        End Try
    End Function

    ''' <summary>
    ''' Appends one entry to the "^"-separated BlackList setting unless it is already present, so
    ''' each host is stored once.
    ''' </summary>
    Public Sub addToBlacklist(ByVal strEmailAddress As String)

        Try
            '' strEmailAddress is untrusted because it comes from an html body which might be malicous,
            '' so as such we must validate it's input,  

            '' If too short or contains <, >, =, then it's an invalid uri, so exit routine
            If Len(Trim(strEmailAddress)) < 5 Or InStr(strEmailAddress, "=") Or InStr(strEmailAddress, ">") Or InStr(strEmailAddress, "<") Then Exit Sub
            Dim strList As String = getRegSetting("BlackList")
            ' A missing BlackList value is Nothing, which equals "" in this comparison, so the
            ' first entry starts the list.
            If strList = "" Then
                strList = strEmailAddress
            ElseIf InStr(strList, "^") = 0 Then ' for legacy's sake until consolidateBlacklist() runs once.
                If strList <> strEmailAddress Then
                    strList = strList & "^" & strEmailAddress
                End If
            Else
                ' Wrapping both the list and the entry in "^" matches whole entries only, so
                ' "abc.org" is not treated as present in "xabc.org^def.com".
                If InStr("^" & strList & "^", "^" & strEmailAddress & "^") = 0 Then
                    strList = strList & "^" & strEmailAddress
                End If
            End If
            saveRegSetting("BlackList", strList)
        Catch ex As Exception
            DebugWriter("Error SellaRaAddIn_addToBlacklist", ex.ToString())
        End Try
    End Sub
    ''' <summary>
    ''' Releases a COM wrapper until its reference count reaches zero, then clears the caller's
    ''' variable through ByRef. A non-COM object makes ReleaseComObject throw, which is logged, and
    ''' the variable is cleared in either case.
    ''' </summary>
    Public Sub DisposeObject(ByRef obj As Object)
        Try
            If obj Is Nothing Then
                Exit Sub
            End If
            While (System.Runtime.InteropServices.Marshal.ReleaseComObject(obj) > 0)
            End While
        Catch internalException As System.SystemException
            DebugWriter("DisposeObject Exception: {0}", internalException.Message)
        Finally
            obj = Nothing
        End Try
    End Sub


End Module
