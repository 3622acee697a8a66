' Stand-in for the Outlook 2000 type library (Outlook9): mail and contact items. A mail item is
' an .eml file of the store (headers, a blank line, the body; multipart, base64 and
' quoted-printable bodies are read); a contact is a .vcf file (FN and EMAIL lines). An item is
' unread until its file carries "X-Unread: False"; "X-Message-Class:" gives another class than
' IPM.Note. Moves and sends change the files.
Imports System
Imports System.Collections
Imports System.Collections.Generic
Imports System.Globalization
Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions

''' <summary>The parts of an .eml file, as Redemption reads them (stand-in side).</summary>
Public Class MimeMessage
    ''' <summary>The header block as it stands in the file (the transport headers).</summary>
    Public RawHeaders As String = ""
    Public ReadOnly Headers As New List(Of KeyValuePair(Of String, String))
    Public Body As String = ""
    Public HTMLBody As String = ""

    Public Shared Function Parse(ByVal text As String) As MimeMessage
        Dim m As New MimeMessage()
        Dim body As String = ""
        SplitHeaders(text, m.RawHeaders, body)
        ReadHeaders(m.RawHeaders, m.Headers)
        m.ReadPart(m.Headers, body)
        If m.Body = "" AndAlso m.HTMLBody <> "" Then m.Body = WebUtilityDecode(Regex.Replace(m.HTMLBody, "<[^>]*>", ""))
        Return m
    End Function

    Private Shared Sub SplitHeaders(ByVal text As String, ByRef headers As String, ByRef body As String)
        Dim m As Match = Regex.Match(text, "\r?\n\r?\n")
        If m.Success Then
            headers = text.Substring(0, m.Index)
            body = text.Substring(m.Index + m.Length)
        Else
            headers = text
            body = ""
        End If
    End Sub

    Private Shared Sub ReadHeaders(ByVal raw As String, ByVal list As List(Of KeyValuePair(Of String, String)))
        For Each line As String In Regex.Split(raw, "\r?\n")
            If line.Length > 0 AndAlso (line(0) = " "c OrElse line(0) = vbTab) AndAlso list.Count > 0 Then
                Dim last As KeyValuePair(Of String, String) = list(list.Count - 1)
                list(list.Count - 1) = New KeyValuePair(Of String, String)(last.Key, last.Value & " " & line.Trim())
            ElseIf line.IndexOf(":"c) > 0 Then
                list.Add(New KeyValuePair(Of String, String)(line.Substring(0, line.IndexOf(":"c)).Trim(), line.Substring(line.IndexOf(":"c) + 1).Trim()))
            End If
        Next
    End Sub

    Public Shared Function Find(ByVal list As List(Of KeyValuePair(Of String, String)), ByVal name As String) As String
        For Each h As KeyValuePair(Of String, String) In list
            If String.Equals(h.Key, name, StringComparison.OrdinalIgnoreCase) Then Return h.Value
        Next
        Return Nothing
    End Function

    Public Function Header(ByVal name As String) As String
        Return Find(Headers, name)
    End Function

    Private Sub ReadPart(ByVal headers As List(Of KeyValuePair(Of String, String)), ByVal content As String)
        Dim type As String = If(Find(headers, "Content-Type"), "text/plain")
        If type.StartsWith("multipart/", StringComparison.OrdinalIgnoreCase) Then
            Dim b As Match = Regex.Match(type, "boundary=""?([^"";]+)""?", RegexOptions.IgnoreCase)
            If Not b.Success Then Return
            Dim parts As String() = content.Split(New String() {"--" & b.Groups(1).Value}, StringSplitOptions.None)
            For i As Integer = 1 To parts.Length - 1
                If parts(i).StartsWith("--") Then Exit For
                Dim raw As String = "", partBody As String = ""
                SplitHeaders(parts(i).TrimStart(ControlChars.Cr, ControlChars.Lf), raw, partBody)
                Dim partHeaders As New List(Of KeyValuePair(Of String, String))
                ReadHeaders(raw, partHeaders)
                ReadPart(partHeaders, partBody)
            Next
            Return
        End If
        Dim text As String = Decode(content, Find(headers, "Content-Transfer-Encoding"))
        If type.StartsWith("text/html", StringComparison.OrdinalIgnoreCase) Then
            If HTMLBody = "" Then HTMLBody = text
        ElseIf type.StartsWith("text/", StringComparison.OrdinalIgnoreCase) Then
            If Body = "" Then Body = text
        End If
    End Sub

    Private Shared Function Decode(ByVal body As String, ByVal encoding As String) As String
        Select Case If(encoding, "").Trim().ToLowerInvariant()
            Case "base64"
                Try
                    Return System.Text.Encoding.UTF8.GetString(Convert.FromBase64String(Regex.Replace(body, "\s", "")))
                Catch
                    Return body
                End Try
            Case "quoted-printable"
                Dim s As String = Regex.Replace(body, "=\r?\n", "")
                Dim bytes As New List(Of Byte)
                Dim i As Integer = 0
                While i < s.Length
                    If s(i) = "="c AndAlso i + 2 < s.Length AndAlso Uri.IsHexDigit(s(i + 1)) AndAlso Uri.IsHexDigit(s(i + 2)) Then
                        bytes.Add(Convert.ToByte(s.Substring(i + 1, 2), 16))
                        i += 3
                    Else
                        bytes.AddRange(System.Text.Encoding.UTF8.GetBytes(s(i)))
                        i += 1
                    End If
                End While
                Return System.Text.Encoding.UTF8.GetString(bytes.ToArray())
            Case Else
                Return body
        End Select
    End Function

    Private Shared Function WebUtilityDecode(ByVal s As String) As String
        Return s.Replace("&nbsp;", " ").Replace("&lt;", "<").Replace("&gt;", ">").Replace("&quot;", """").Replace("&amp;", "&")
    End Function

    ''' <summary>"Name &lt;a@b&gt;" gives a@b; a bare address is itself.</summary>
    Public Shared Function Address(ByVal mailbox As String) As String
        If mailbox Is Nothing Then Return Nothing
        Dim m As Match = Regex.Match(mailbox, "<([^>]*)>")
        If m.Success Then Return m.Groups(1).Value.Trim()
        Return mailbox.Trim().Trim(""""c)
    End Function

    ''' <summary>The mailboxes of an address list header (commas outside quotes and brackets).</summary>
    Public Shared Function Mailboxes(ByVal value As String) As List(Of String)
        Dim result As New List(Of String)
        If value Is Nothing Then Return result
        Dim cur As New StringBuilder()
        Dim quoted As Boolean = False, bracket As Boolean = False
        For Each c As Char In value
            If c = """"c Then quoted = Not quoted
            If c = "<"c Then bracket = True
            If c = ">"c Then bracket = False
            If c = ","c AndAlso Not quoted AndAlso Not bracket Then
                If cur.ToString().Trim() <> "" Then result.Add(cur.ToString().Trim())
                cur.Length = 0
            Else
                cur.Append(c)
            End If
        Next
        If cur.ToString().Trim() <> "" Then result.Add(cur.ToString().Trim())
        Return result
    End Function
End Class

''' <summary>What mail and contact items share: the store file they are, in its folder.</summary>
Public MustInherit Class StoreItem
    Friend ReadOnly m_app As Application
    Friend m_folder As MAPIFolder
    Friend m_file As String

    Friend Sub New(ByVal app As Application, ByVal folder As MAPIFolder, ByVal file As String)
        m_app = app
        m_folder = folder
        m_file = file
    End Sub

    Public ReadOnly Property EntryID() As String
        Get
            If m_file Is Nothing Then Return ""
            Return Outlook9.Application.ToID(m_folder.FolderPath & "/" & System.IO.Path.GetFileName(m_file))
        End Get
    End Property

    Public ReadOnly Property Parent() As MAPIFolder
        Get
            Return m_folder
        End Get
    End Property

    ''' <summary>Moves the item and its file into the folder (ItemAdd fires there).</summary>
    Public Function Move(ByVal DestFldr As MAPIFolder) As Object
        If m_file Is Nothing Then Throw New InvalidOperationException("The item has not been saved.")
        If DestFldr.FullPath = m_folder.FullPath Then Return Me
        m_file = m_app.MoveFile(m_file, DestFldr)
        m_folder = DestFldr
        DestFldr.ItemArrived(m_file)
        Return Me
    End Function
End Class

Public Class MailItem
    Inherits StoreItem

    Private m_message As MimeMessage
    Private m_subject As String
    Private m_body As String
    Private m_htmlBody As String
    Private ReadOnly m_recipients As Recipients

    Friend Sub New(ByVal app As Application, ByVal folder As MAPIFolder, ByVal file As String)
        MyBase.New(app, folder, file)
        m_recipients = New Recipients(app)
        If file Is Nothing Then
            m_message = New MimeMessage()
        Else
            m_message = MimeMessage.Parse(System.IO.File.ReadAllText(file))
            For Each h As String In New String() {"To", "Cc"}
                For Each mb As String In MimeMessage.Mailboxes(m_message.Header(h))
                    m_recipients.Add(mb)
                Next
            Next
        End If
        m_subject = If(m_message.Header("Subject"), "")
        m_body = m_message.Body
        m_htmlBody = m_message.HTMLBody
    End Sub

    ''' <summary>Stand-in side: the parsed file, which Redemption reads its MAPI properties from.</summary>
    Public ReadOnly Property Message() As MimeMessage
        Get
            Return m_message
        End Get
    End Property

    ''' <summary>Host side: the item's file in the store (Nothing until sent).</summary>
    Public ReadOnly Property FilePath() As String
        Get
            Return m_file
        End Get
    End Property

    Public ReadOnly Property MessageClass() As String
        Get
            Return If(m_message.Header("X-Message-Class"), "IPM.Note")
        End Get
    End Property

    Public Property Subject() As String
        Get
            Return m_subject
        End Get
        Set(ByVal value As String)
            m_subject = value
        End Set
    End Property

    Public Property Body() As String
        Get
            Return m_body
        End Get
        Set(ByVal value As String)
            m_body = value
        End Set
    End Property

    ''' <summary>
    ''' HTMLBody is read-only in this stub, so an add-in can only read the HTML it was parsed with;
    ''' in Outlook, HTMLBody on a mail item can also be set.
    ''' </summary>
    Public ReadOnly Property HTMLBody() As String
        Get
            Return m_htmlBody
        End Get
    End Property

    ''' <summary>Stand-in side: the sender's address (PR_SENDER_EMAIL_ADDRESS).</summary>
    Public ReadOnly Property SenderEmailAddress() As String
        Get
            Return MimeMessage.Address(m_message.Header("From"))
        End Get
    End Property

    Public ReadOnly Property SentOn() As Date
        Get
            Dim d As String = m_message.Header("Date")
            If d IsNot Nothing Then
                d = Regex.Replace(Regex.Replace(d, "\([^)]*\)", ""), "([+-]\d\d)(\d\d)\s*$", "$1:$2").Trim()
                d = Regex.Replace(d, "^[A-Za-z]{3},\s*", "")
                Dim result As DateTimeOffset
                If DateTimeOffset.TryParse(d, CultureInfo.InvariantCulture, DateTimeStyles.None, result) Then Return result.LocalDateTime
            End If
            Return ReceivedTime
        End Get
    End Property

    Public ReadOnly Property ReceivedTime() As Date
        Get
            ' An item with no file, meaning one not yet sent, gives the current time here, and
            ' SentOn falls back to this value when the Date header is missing or unreadable.
            ' Outlook instead reports the "no date" value, 1 January 4501, for times an item does
            ' not have yet.
            If m_file Is Nothing Then Return Date.Now
            Return System.IO.File.GetLastWriteTime(m_file)
        End Get
    End Property

    ''' <summary>True until the file says "X-Unread: False"; a change is written to the file.</summary>
    Public Property UnRead() As Boolean
        Get
            Return Not String.Equals(m_message.Header("X-Unread"), "False", StringComparison.OrdinalIgnoreCase)
        End Get
        Set(ByVal value As Boolean)
            SetHeader("X-Unread", If(value, "True", "False"))
        End Set
    End Property

    Public ReadOnly Property Recipients() As Recipients
        Get
            Return m_recipients
        End Get
    End Property

    ''' <summary>Sends the item: it is written as an .eml into Sent Items, From the store's user.</summary>
    Public Sub Send()
        If m_recipients.Count = 0 Then Throw New InvalidOperationException("There must be at least one name or distribution list in the To, Cc, or Bcc box.")
        Dim sent As MAPIFolder = m_app.Session.GetDefaultFolder(OlDefaultFolders.olFolderSentMail)
        Dim toList As New List(Of String)
        ' Every recipient is written on the To line, because recipients in this stub carry no
        ' type. In Outlook, recipients added as Cc or Bcc keep that type when the item is sent.
        For Each r As Recipient In m_recipients
            toList.Add(r.Address)
        Next
        Dim sb As New StringBuilder()
        sb.Append("From: " & m_app.UserAddress & vbCrLf)
        sb.Append("To: " & String.Join(", ", toList.ToArray()) & vbCrLf)
        sb.Append("Subject: " & m_subject & vbCrLf)
        sb.Append("Date: " & Date.Now.ToString("ddd, dd MMM yyyy HH:mm:ss ", CultureInfo.InvariantCulture) & Date.Now.ToString("zzz").Replace(":", "") & vbCrLf)
        sb.Append("Message-ID: <" & Guid.NewGuid().ToString("N") & "@" & Environment.MachineName & ">" & vbCrLf)
        If m_htmlBody <> "" Then sb.Append("Content-Type: text/html; charset=utf-8" & vbCrLf) Else sb.Append("Content-Type: text/plain; charset=utf-8" & vbCrLf)
        sb.Append("X-Unread: False" & vbCrLf & vbCrLf)
        sb.Append(If(m_htmlBody <> "", m_htmlBody, m_body))
        SyncLock m_app.StoreLock
            m_file = Outlook9.Application.FreeName(sent.FullPath, "sent-" & Date.Now.ToString("yyyyMMdd-HHmmss-fff") & ".eml")
            System.IO.File.WriteAllText(m_file, sb.ToString())
        End SyncLock
        m_folder = sent
        m_message = MimeMessage.Parse(sb.ToString())
        sent.ItemArrived(m_file)
    End Sub

    ''' <summary>Sets one header of the item, in its file when it has one.</summary>
    Private Sub SetHeader(ByVal name As String, ByVal value As String)
        If m_file Is Nothing Then
            m_message.Headers.RemoveAll(Function(h As KeyValuePair(Of String, String)) String.Equals(h.Key, name, StringComparison.OrdinalIgnoreCase))
            m_message.Headers.Add(New KeyValuePair(Of String, String)(name, value))
            Return
        End If
        SyncLock m_app.StoreLock
            Dim text As String = System.IO.File.ReadAllText(m_file)
            text = Regex.Replace(text, "\A((?:(?!\r?\n\r?\n)[\s\S])*?)^" & Regex.Escape(name) & ":[^\r\n]*\r?\n", "$1", RegexOptions.Multiline Or RegexOptions.IgnoreCase)
            text = name & ": " & value & vbCrLf & text
            System.IO.File.WriteAllText(m_file, text)
            m_message = MimeMessage.Parse(text)
        End SyncLock
    End Sub
End Class

Public Class ContactItem
    Inherits StoreItem

    Private m_fullName As String = ""
    Private m_email As String = ""

    Friend Sub New(ByVal app As Application, ByVal folder As MAPIFolder, ByVal file As String)
        MyBase.New(app, folder, file)
        For Each line As String In System.IO.File.ReadAllLines(file)
            Dim colon As Integer = line.IndexOf(":"c)
            If colon < 0 Then Continue For
            Dim key As String = line.Substring(0, colon).Split(";"c)(0).Trim().ToUpperInvariant()
            If key = "FN" Then m_fullName = line.Substring(colon + 1).Trim()
            If key = "EMAIL" AndAlso m_email = "" Then m_email = line.Substring(colon + 1).Trim()
        Next
    End Sub

    Public ReadOnly Property MessageClass() As String
        Get
            ' This value is fixed in the stub. In Outlook, a contact's MessageClass can also be a
            ' custom class that extends IPM.Contact.
            Return "IPM.Contact"
        End Get
    End Property

    Public ReadOnly Property FullName() As String
        Get
            Return m_fullName
        End Get
    End Property

    Public ReadOnly Property Email1Address() As String
        Get
            Return m_email
        End Get
    End Property

    Public ReadOnly Property UnRead() As Boolean
        Get
            ' This value is fixed at False in the stub. In Outlook, UnRead on a contact item can
            ' be read and set, and it follows the item's state.
            Return False
        End Get
    End Property
End Class

''' <summary>The recipients of a mail item, by position from 1.</summary>
Public Class Recipients
    Inherits ItemList(Of Recipient)

    Private ReadOnly m_app As Application

    Friend Sub New(ByVal app As Application)
        MyBase.New(New List(Of Recipient))
        m_app = app
    End Sub

    ''' <summary>Adds a recipient: an address, or "Name &lt;address&gt;".</summary>
    Public Function Add(ByVal Name As String) As Recipient
        ' Only the address part of Name is kept, so "Name <a@b>" becomes a recipient whose only
        ' value is a@b. An Outlook Recipient keeps the display name it was added with.
        Dim r As New Recipient(MimeMessage.Address(Name))
        m_items.Add(r)
        Return r
    End Function

    ''' <summary>Every recipient with an address resolves.</summary>
    Public Function ResolveAll() As Boolean
        Dim all As Boolean = True
        For Each r As Recipient In m_items
            If Not r.Resolve() Then all = False
        Next
        Return all
    End Function
End Class

Public Class Recipient
    Private ReadOnly m_address As String

    Friend Sub New(ByVal address As String)
        m_address = address
    End Sub

    Public ReadOnly Property Address() As String
        Get
            Return m_address
        End Get
    End Property

    ''' <summary>An SMTP address (with an @) resolves.</summary>
    Public Function Resolve() As Boolean
        ' No address book is consulted here: any text with an @ counts as resolved, and anything
        ' else fails. Outlook instead matches the name against the session's address books.
        Return m_address IsNot Nothing AndAlso m_address.Contains("@")
    End Function
End Class
