' Stand-in for the Redemption library, which reads Outlook items' MAPI properties without
' Outlook's security prompts. CreateObject finds these classes by their ProgIds
' (Redemption.SafeMailItem, Redemption.SafeContactItem, Redemption.MAPIUtils) in Redemption.dll
' beside the program. Values come from the Outlook stand-in's item, i.e. from its mail file.
Imports System
Imports System.Collections
Imports System.Collections.Generic
Imports System.Runtime.InteropServices

''' <summary>The MAPI property tags this stand-in answers (string properties, PT_STRING8).</summary>
Friend Module Tags
    Public Const PR_SUBJECT As Integer = &H37001E
    Public Const PR_TRANSPORT_MESSAGE_HEADERS As Integer = &H7D001E
    Public Const PR_SENDER_EMAIL_ADDRESS As Integer = &HC1F001E
    Public Const PR_EMAIL_ADDRESS As Integer = &H3003001E
    Public Const PR_SMTP_ADDRESS As Integer = &H39FE001E

    ''' <summary>Nothing for an empty value, as a missing property reads.</summary>
    Function OrNothing(ByVal s As String) As Object
        If String.IsNullOrEmpty(s) Then Return Nothing
        Return s
    End Function
End Module

<ProgId("Redemption.SafeMailItem")>
Public Class SafeMailItem
    Private m_item As Outlook9.MailItem

    ''' <summary>The Outlook mail item this reads.</summary>
    Public Property Item() As Object
        Get
            Return m_item
        End Get
        Set(ByVal value As Object)
            If Not TypeOf value Is Outlook9.MailItem Then Throw New ArgumentException("SafeMailItem.Item: not a mail item")
            m_item = DirectCast(value, Outlook9.MailItem)
        End Set
    End Property

    ''' <summary>A MAPI property of the item by its tag; Nothing if the item has no such value.</summary>
    Public ReadOnly Property Fields(ByVal PropTag As Object) As Object
        Get
            Select Case CInt(PropTag)
                Case PR_SUBJECT : Return OrNothing(m_item.Subject)
                Case PR_TRANSPORT_MESSAGE_HEADERS : Return OrNothing(m_item.Message.RawHeaders)
                Case PR_SENDER_EMAIL_ADDRESS : Return m_item.SenderEmailAddress
                Case Else : Return Nothing
            End Select
        End Get
    End Property

    Public Property Subject() As String
        Get
            Return m_item.Subject
        End Get
        Set(ByVal value As String)
            m_item.Subject = value
        End Set
    End Property

    Public Property Body() As String
        Get
            Return m_item.Body
        End Get
        Set(ByVal value As String)
            m_item.Body = value
        End Set
    End Property

    Public ReadOnly Property HTMLBody() As String
        Get
            Return m_item.HTMLBody
        End Get
    End Property

    Public ReadOnly Property Recipients() As SafeRecipients
        Get
            Return New SafeRecipients(m_item.Recipients)
        End Get
    End Property

    ''' <summary>Sends the item through the Outlook stand-in (it lands in Sent Items).</summary>
    Public Sub Send()
        m_item.Send()
    End Sub
End Class

''' <summary>The recipients of a mail item, indexed from 1 as Outlook's are.</summary>
Public Class SafeRecipients
    Implements IEnumerable

    Private ReadOnly m_recipients As Outlook9.Recipients

    Friend Sub New(ByVal recipients As Outlook9.Recipients)
        m_recipients = recipients
    End Sub

    Public ReadOnly Property Count() As Integer
        Get
            Return m_recipients.Count
        End Get
    End Property

    Default Public ReadOnly Property Item(ByVal Index As Object) As SafeRecipient
        Get
            Return New SafeRecipient(m_recipients.Item(Index))
        End Get
    End Property

    Public Function Add(ByVal Name As String) As SafeRecipient
        Return New SafeRecipient(m_recipients.Add(Name))
    End Function

    Public Function ResolveAll() As Boolean
        Return m_recipients.ResolveAll()
    End Function

    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Dim list As New List(Of SafeRecipient)
        For Each r As Outlook9.Recipient In m_recipients
            list.Add(New SafeRecipient(r))
        Next
        Return list.GetEnumerator()
    End Function
End Class

Public Class SafeRecipient
    Private ReadOnly m_recipient As Outlook9.Recipient

    Friend Sub New(ByVal recipient As Outlook9.Recipient)
        m_recipient = recipient
    End Sub

    ''' <summary>PR_SMTP_ADDRESS, PR_EMAIL_ADDRESS; any other tag is Nothing.</summary>
    Public ReadOnly Property Fields(ByVal PropTag As Object) As Object
        Get
            Select Case CInt(PropTag)
                Case PR_SMTP_ADDRESS, PR_EMAIL_ADDRESS : Return OrNothing(m_recipient.Address)
                Case Else : Return Nothing
            End Select
        End Get
    End Property
End Class

<ProgId("Redemption.SafeContactItem")>
Public Class SafeContactItem
    Private m_item As Outlook9.ContactItem

    Public Property Item() As Object
        Get
            Return m_item
        End Get
        Set(ByVal value As Object)
            If Not TypeOf value Is Outlook9.ContactItem Then Throw New ArgumentException("SafeContactItem.Item: not a contact item")
            m_item = DirectCast(value, Outlook9.ContactItem)
        End Set
    End Property

    Public ReadOnly Property Email1Address() As String
        Get
            Return m_item.Email1Address
        End Get
    End Property
End Class

<ProgId("Redemption.MAPIUtils")>
Public Class MAPIUtils
    ''' <summary>Redemption frees its cached MAPI objects here; this stand-in holds none.</summary>
    Public Sub Cleanup()
    End Sub
End Class
