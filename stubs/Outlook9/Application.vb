' Stand-in for the Outlook 2000 type library (Outlook9): the application, its MAPI namespace,
' explorers and inspectors. Everything works over a mail store folder: one sub-folder per mail
' folder ("Inbox", "Sent Items", "Contacts", ...), holding one .eml file per mail and one .vcf
' file per contact. OutlookHost (stubs/OutlookHost) creates the Application and drives it.
Imports System
Imports System.Collections
Imports System.Collections.Generic
Imports System.IO
Imports System.Text
Imports System.Threading

Public Enum OlDefaultFolders
    olFolderSentMail = 5
    olFolderInbox = 6
    olFolderContacts = 10
End Enum

Public Enum OlItemType
    olMailItem = 0
End Enum

Public Class Application
    Private ReadOnly m_session As [NameSpace]
    Private ReadOnly m_explorers As New Explorers()
    Private ReadOnly m_inspectors As New Inspectors()
    Private ReadOnly m_addIns As New Office9.COMAddIns()
    ' Host side: the store folder, the user's own address (the sender of what is sent), the lock
    ' every file change takes, and the thread events are raised on.
    Public ReadOnly StorePath As String
    Public ReadOnly UserAddress As String
    Friend ReadOnly StoreLock As New Object()
    Private ReadOnly m_context As SynchronizationContext
    Private ReadOnly m_uiThread As Integer

    ''' <summary>Host side: opens the store folder, making Inbox, Sent Items and Contacts if missing.
    ''' Events are raised on the thread that creates the application.</summary>
    Public Sub New(ByVal storePath As String, ByVal userAddress As String)
        Me.StorePath = System.IO.Path.GetFullPath(storePath)
        Me.UserAddress = userAddress
        For Each f As String In New String() {"Inbox", "Sent Items", "Contacts"}
            Directory.CreateDirectory(System.IO.Path.Combine(Me.StorePath, f))
        Next
        m_context = SynchronizationContext.Current
        m_uiThread = Thread.CurrentThread.ManagedThreadId
        m_session = New [NameSpace](Me)
        m_explorers.Add(New ExplorerClass(Me, m_session.GetDefaultFolder(OlDefaultFolders.olFolderInbox)))
    End Sub

    ''' <summary>Runs an event on the application's thread, as Outlook raises its events.</summary>
    Friend Sub Raise(ByVal action As Action)
        If m_context Is Nothing OrElse Thread.CurrentThread.ManagedThreadId = m_uiThread Then
            action()
        Else
            m_context.Post(Sub(state As Object) action(), Nothing)
        End If
    End Sub

    Public ReadOnly Property Session() As [NameSpace]
        Get
            Return m_session
        End Get
    End Property

    Public Function GetNamespace(ByVal Type As String) As [NameSpace]
        If Not String.Equals(Type, "MAPI", StringComparison.OrdinalIgnoreCase) Then Throw New ArgumentException("Unknown namespace type: " & Type)
        Return m_session
    End Function

    Public Function ActiveExplorer() As ExplorerClass
        If m_explorers.Count = 0 Then Return Nothing
        Return m_explorers.Item(1)
    End Function

    Public ReadOnly Property Explorers() As Explorers
        Get
            Return m_explorers
        End Get
    End Property

    Public ReadOnly Property Inspectors() As Inspectors
        Get
            Return m_inspectors
        End Get
    End Property

    Public ReadOnly Property COMAddIns() As Office9.COMAddIns
        Get
            Return m_addIns
        End Get
    End Property

    ''' <summary>A new unsaved item: a mail item (Send puts it in Sent Items) or a contact.</summary>
    Public Function CreateItem(ByVal ItemType As OlItemType) As Object
        Select Case ItemType
            Case OlItemType.olMailItem
                Return New MailItem(Me, Nothing, Nothing)
            Case Else
                Throw New NotSupportedException("CreateItem: item type " & ItemType.ToString())
        End Select
    End Function

    ' ---- store helpers ----

    ''' <summary>A folder's entry ID: its path in the store, as hex.</summary>
    Friend Shared Function ToID(ByVal text As String) As String
        Dim sb As New StringBuilder()
        For Each b As Byte In Encoding.UTF8.GetBytes(text)
            sb.Append(b.ToString("X2"))
        Next
        Return sb.ToString()
    End Function

    Friend Shared Function FromID(ByVal id As String) As String
        Dim bytes(id.Length \ 2 - 1) As Byte
        For i As Integer = 0 To bytes.Length - 1
            bytes(i) = Convert.ToByte(id.Substring(i * 2, 2), 16)
        Next
        Return Encoding.UTF8.GetString(bytes)
    End Function

    ''' <summary>Loads the item a store file holds: .vcf is a contact, anything else a mail.</summary>
    Friend Function LoadItem(ByVal folder As MAPIFolder, ByVal file As String) As Object
        If file.EndsWith(".vcf", StringComparison.OrdinalIgnoreCase) Then Return New ContactItem(Me, folder, file)
        Return New MailItem(Me, folder, file)
    End Function

    ''' <summary>Moves a store file into a folder under a free name; answers the new path.</summary>
    Friend Function MoveFile(ByVal file As String, ByVal dest As MAPIFolder) As String
        SyncLock StoreLock
            Dim target As String = FreeName(dest.FullPath, System.IO.Path.GetFileName(file))
            System.IO.File.Move(file, target)
            Return target
        End SyncLock
    End Function

    ''' <summary>Host side: a free file name for name in dir: name itself, else name-2, name-3, ...
    ''' (before the extension).</summary>
    Public Shared Function FreeName(ByVal dir As String, ByVal name As String) As String
        Dim target As String = System.IO.Path.Combine(dir, name)
        Dim n As Integer = 2
        While System.IO.File.Exists(target)
            target = System.IO.Path.Combine(dir, System.IO.Path.GetFileNameWithoutExtension(name) & "-" & n & System.IO.Path.GetExtension(name))
            n += 1
        End While
        Return target
    End Function
End Class

Public Class [NameSpace]
    Private ReadOnly m_app As Application
    Private ReadOnly m_folders As New Dictionary(Of String, MAPIFolder)(StringComparer.OrdinalIgnoreCase)
    ''' <summary>Host side: the folder the next PickFolder answers (Nothing: the user cancels).</summary>
    Public NextPick As MAPIFolder

    Friend Sub New(ByVal app As Application)
        m_app = app
    End Sub

    ''' <summary>Host side: the folder at this path in the store ("Inbox", "Spam", ...), made if
    ''' missing when create is set; otherwise Nothing if missing.</summary>
    Public Function FolderByPath(ByVal path As String, ByVal create As Boolean) As MAPIFolder
        path = path.Trim().Trim("/"c).Replace("\"c, "/"c)
        If path = "" Then Return Nothing
        Dim full As String = System.IO.Path.Combine(m_app.StorePath, path)
        If Not Directory.Exists(full) Then
            If Not create Then Return Nothing
            Directory.CreateDirectory(full)
        End If
        SyncLock m_folders
            Dim f As MAPIFolder = Nothing
            If Not m_folders.TryGetValue(path, f) Then
                f = New MAPIFolder(m_app, path)
                m_folders(path) = f
            End If
            Return f
        End SyncLock
    End Function

    Public Function GetDefaultFolder(ByVal FolderType As OlDefaultFolders) As MAPIFolder
        Select Case FolderType
            Case OlDefaultFolders.olFolderInbox : Return FolderByPath("Inbox", True)
            Case OlDefaultFolders.olFolderSentMail : Return FolderByPath("Sent Items", True)
            Case OlDefaultFolders.olFolderContacts : Return FolderByPath("Contacts", True)
            Case Else
                Throw New ArgumentException("GetDefaultFolder: no folder for " & FolderType.ToString())
        End Select
    End Function

    Public Function GetFolderFromID(ByVal EntryIDFolder As String, Optional ByVal EntryIDStore As Object = Nothing) As MAPIFolder
        Dim f As MAPIFolder = Nothing
        Try
            f = FolderByPath(Outlook9.Application.FromID(EntryIDFolder), False)
        Catch
        End Try
        If f Is Nothing Then Throw New ArgumentException("The operation failed. An object could not be found: " & EntryIDFolder)
        Return f
    End Function

    ''' <summary>Answers the folder the host was told to pick, once; Nothing when none was named.</summary>
    Public Function PickFolder() As MAPIFolder
        Dim f As MAPIFolder = NextPick
        NextPick = Nothing
        Return f
    End Function

    ''' <summary>The store's folders.</summary>
    Public ReadOnly Property Folders() As Folders
        Get
            Return New Folders(m_app, "")
        End Get
    End Property
End Class

''' <summary>The sub-folders of a folder (or of the store).</summary>
Public Class Folders
    Inherits ItemList(Of MAPIFolder)

    Private ReadOnly m_app As Application
    Private ReadOnly m_path As String

    Friend Sub New(ByVal app As Application, ByVal path As String)
        MyBase.New(Nothing)
        m_app = app
        m_path = path
    End Sub

    Friend Overrides Function List() As List(Of MAPIFolder)
        Dim result As New List(Of MAPIFolder)()
        Dim dirs As String() = Directory.GetDirectories(System.IO.Path.Combine(m_app.StorePath, m_path))
        Array.Sort(dirs, StringComparer.Ordinal)
        For Each d As String In dirs
            Dim name As String = System.IO.Path.GetFileName(d)
            If name.StartsWith(".") Then Continue For
            result.Add(m_app.Session.FolderByPath(If(m_path = "", name, m_path & "/" & name), False))
        Next
        Return result
    End Function
End Class

Public Class MAPIFolder
    Private ReadOnly m_app As Application
    Private ReadOnly m_path As String
    ' Every live Items of this folder (the add-in keeps them to hear ItemAdd).
    Private ReadOnly m_watchers As New List(Of WeakReference)

    Friend Sub New(ByVal app As Application, ByVal path As String)
        m_app = app
        m_path = path
    End Sub

    Public ReadOnly Property Name() As String
        Get
            Return System.IO.Path.GetFileName(m_path)
        End Get
    End Property

    ''' <summary>The folder's path in the store, e.g. "Inbox".</summary>
    Public ReadOnly Property FolderPath() As String
        Get
            Return m_path
        End Get
    End Property

    ''' <summary>Host side: the folder's directory.</summary>
    Public ReadOnly Property FullPath() As String
        Get
            Return System.IO.Path.Combine(m_app.StorePath, m_path)
        End Get
    End Property

    Public ReadOnly Property EntryID() As String
        Get
            Return Outlook9.Application.ToID(m_path)
        End Get
    End Property

    Public ReadOnly Property Application() As Application
        Get
            Return m_app
        End Get
    End Property

    Public ReadOnly Property Items() As Items
        Get
            Return New Items(Me, Nothing)
        End Get
    End Property

    Friend Sub Watch(ByVal items As Items)
        SyncLock m_watchers
            m_watchers.RemoveAll(Function(w As WeakReference) Not w.IsAlive)
            m_watchers.Add(New WeakReference(items))
        End SyncLock
    End Sub

    ''' <summary>The store files of the folder, in name order: the order of Items.</summary>
    Friend Function Files() As String()
        Dim names As New List(Of String)()
        For Each f As String In Directory.GetFiles(FullPath)
            If Not System.IO.Path.GetFileName(f).StartsWith(".") Then names.Add(f)
        Next
        names.Sort(StringComparer.Ordinal)
        Return names.ToArray()
    End Function

    ''' <summary>Host side, and after a move or send: tells every live Items of this folder that
    ''' the item arrived (ItemAdd), on the application's thread.</summary>
    Public Sub ItemArrived(ByVal file As String)
        Dim live As New List(Of Items)()
        SyncLock m_watchers
            For Each w As WeakReference In m_watchers
                Dim i As Items = TryCast(w.Target, Items)
                If i IsNot Nothing Then live.Add(i)
            Next
        End SyncLock
        If live.Count = 0 Then Return
        m_app.Raise(Sub()
                        For Each i As Items In live
                            ' As Outlook does, an add-in's failing handler stops nothing.
                            Try
                                i.OnItemAdd(m_app.LoadItem(Me, file))
                            Catch ex As Exception
                                Console.Error.WriteLine("ItemAdd handler failed: " & ex.ToString())
                            End Try
                        Next
                    End Sub)
    End Sub
End Class

Public Delegate Sub ItemsEvents_ItemAddEventHandler(ByVal Item As Object)

''' <summary>The items of a folder, live (each call reads the folder), optionally restricted.</summary>
Public Class Items
    Inherits ItemList(Of Object)

    Private ReadOnly m_folder As MAPIFolder
    Private ReadOnly m_filter As String

    Public Event ItemAdd As ItemsEvents_ItemAddEventHandler

    Friend Sub New(ByVal folder As MAPIFolder, ByVal filter As String)
        MyBase.New(Nothing)
        m_folder = folder
        m_filter = filter
        folder.Watch(Me)
    End Sub

    Friend Sub OnItemAdd(ByVal item As Object)
        If m_filter Is Nothing OrElse Restriction.Matches(item, m_filter) Then RaiseEvent ItemAdd(item)
    End Sub

    Friend Overrides Function List() As List(Of Object)
        Dim result As New List(Of Object)()
        SyncLock m_folder.Application.StoreLock
            For Each f As String In m_folder.Files()
                Dim item As Object = m_folder.Application.LoadItem(m_folder, f)
                If m_filter Is Nothing OrElse Restriction.Matches(item, m_filter) Then result.Add(item)
            Next
        End SyncLock
        Return result
    End Function

    ''' <summary>By position from 1.</summary>
    Default Public Overrides ReadOnly Property Item(ByVal Index As Object) As Object
        Get
            Dim l As List(Of Object) = List()
            Dim i As Integer = CInt(Index)
            If i < 1 OrElse i > l.Count Then Throw New IndexOutOfRangeException("Array index out of bounds.")
            Return l(i - 1)
        End Get
    End Property

    ''' <summary>The items matching a filter such as "[MessageClass] = 'IPM.NOTE' AND [Unread]=True".</summary>
    Public Function Restrict(ByVal Filter As String) As Items
        Restriction.Check(Filter)
        If m_filter IsNot Nothing Then Filter = m_filter & " AND " & Filter
        Return New Items(m_folder, Filter)
    End Function

    Public ReadOnly Property Parent() As MAPIFolder
        Get
            Return m_folder
        End Get
    End Property
End Class

''' <summary>Outlook's Restrict filter: "[Property] = value" conditions joined by AND; a value is
''' 'text' (compared without case), True/False or a number.</summary>
Friend Module Restriction
    Private ReadOnly Condition As New Text.RegularExpressions.Regex("^\s*\[(\w+)\]\s*=\s*(?:'([^']*)'|""([^""]*)""|(\S+))\s*$")

    Private Function Parts(ByVal filter As String) As String()
        Return Text.RegularExpressions.Regex.Split(filter, "\s+AND\s+", Text.RegularExpressions.RegexOptions.IgnoreCase)
    End Function

    Sub Check(ByVal filter As String)
        For Each p As String In Parts(filter)
            If Not Condition.IsMatch(p) Then Throw New ArgumentException("Cannot parse condition. Error at """ & p & """.")
        Next
    End Sub

    Function Matches(ByVal item As Object, ByVal filter As String) As Boolean
        For Each p As String In Parts(filter)
            Dim m As Text.RegularExpressions.Match = Condition.Match(p)
            Dim prop As Reflection.PropertyInfo = item.GetType().GetProperty(m.Groups(1).Value, Reflection.BindingFlags.Public Or Reflection.BindingFlags.Instance Or Reflection.BindingFlags.IgnoreCase)
            If prop Is Nothing Then Return False
            Dim value As Object = prop.GetValue(item, Nothing)
            Dim wanted As String
            If m.Groups(2).Success Then
                wanted = m.Groups(2).Value
            ElseIf m.Groups(3).Success Then
                wanted = m.Groups(3).Value
            Else
                wanted = m.Groups(4).Value
            End If
            If Not String.Equals(Convert.ToString(value, Globalization.CultureInfo.InvariantCulture), wanted, StringComparison.OrdinalIgnoreCase) Then Return False
        Next
        Return True
    End Function
End Module
