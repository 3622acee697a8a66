' Stand-in for the Office 2000 type library (Office9): the command bars an Office host shows and
' the add-ins it lists (COMAddIns). The objects hold their state; OutlookHost draws each bar of
' its explorer as a tool strip and calls Execute when a button is clicked (a toolbar click, or
' its "click <caption>" command). Bars not added as Temporary are kept from one session to the
' next, as Office keeps them (in the file the host names; their controls are not kept).
Imports System
Imports System.Collections
Imports System.Collections.Generic
Imports System.IO
Imports System.Threading

Public Enum MsoControlType
    msoControlButton = 1
    msoControlPopup = 10
End Enum

Public Enum MsoBarPosition
    msoBarTop = 1
End Enum

''' <summary>What the collections here share: an item by name (any case) or by position from 1
''' (an unknown name throws, as Office does), Count, and For Each over a copy.</summary>
Public MustInherit Class NamedList(Of T)
    Implements IEnumerable

    Friend ReadOnly m_items As New List(Of T)
    Private ReadOnly m_what As String
    Private ReadOnly m_name As Func(Of T, String)

    ''' <summary>what: the kind of item, for the error; name: the name an item is found by.</summary>
    Friend Sub New(ByVal what As String, ByVal name As Func(Of T, String))
        m_what = what
        m_name = name
    End Sub

    Default Public ReadOnly Property Item(ByVal Index As Object) As T
        Get
            SyncLock m_items
                If TypeOf Index Is String Then
                    For Each x As T In m_items
                        If String.Equals(m_name(x), CStr(Index), StringComparison.OrdinalIgnoreCase) Then Return x
                    Next
                    Throw New ArgumentException("Invalid procedure call or argument: no " & m_what & " '" & CStr(Index) & "'")
                End If
                Return m_items(CInt(Index) - 1)
            End SyncLock
        End Get
    End Property

    Public ReadOnly Property Count() As Integer
        Get
            SyncLock m_items
                Return m_items.Count
            End SyncLock
        End Get
    End Property

    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        SyncLock m_items
            Return New List(Of T)(m_items).GetEnumerator()
        End SyncLock
    End Function

    Friend Sub RemoveItem(ByVal x As T)
        SyncLock m_items
            m_items.Remove(x)
        End SyncLock
    End Sub
End Class

''' <summary>The command bars of one window (an explorer), by name or by position.</summary>
Public Class CommandBars
    Inherits NamedList(Of CommandBar)

    ''' <summary>Host side: goes up on every change of any bar or control, so the host redraws.</summary>
    Public Shared Changes As Integer
    Private ReadOnly m_file As String

    Public Sub New()
        MyBase.New("command bar", Function(bar As CommandBar) bar.Name)
    End Sub

    ''' <summary>Host side: the bars kept in this file come back; later changes are saved to it.</summary>
    Public Sub New(ByVal keepFile As String)
        Me.New()
        m_file = keepFile
        If Not File.Exists(m_file) Then Return
        For Each line As String In File.ReadAllLines(m_file)
            Dim parts As String() = line.Split(ControlChars.Tab)
            If parts.Length < 3 Then Continue For
            Dim bar As New CommandBar(Me)
            bar.Load(parts(0), parts(1) = "True", CType(CInt(parts(2)), MsoBarPosition))
            m_items.Add(bar)
        Next
    End Sub

    ''' <summary>Writes the bars that are not temporary to the keep file.</summary>
    Friend Sub Save()
        If m_file Is Nothing Then Return
        Dim lines As New List(Of String)
        SyncLock m_items
            For Each bar As CommandBar In m_items
                If bar.Kept Then lines.Add(bar.Name & ControlChars.Tab & bar.Visible.ToString() & ControlChars.Tab & CInt(bar.Position).ToString())
            Next
        End SyncLock
        File.WriteAllLines(m_file, lines.ToArray())
    End Sub

    Friend Shared Sub Changed()
        Interlocked.Increment(Changes)
    End Sub

    Public Function Add(Optional ByVal Name As Object = Nothing, Optional ByVal Position As Object = Nothing, Optional ByVal MenuBar As Object = Nothing, Optional ByVal Temporary As Object = Nothing) As CommandBar
        Dim bar As New CommandBar(Me)
        If Name IsNot Nothing AndAlso Not TypeOf Name Is Reflection.Missing Then bar.Name = CStr(Name)
        If Position IsNot Nothing AndAlso Not TypeOf Position Is Reflection.Missing Then bar.Position = CType(CInt(Position), MsoBarPosition)
        bar.Kept = Temporary Is Nothing OrElse TypeOf Temporary Is Reflection.Missing OrElse Not CBool(Temporary)
        SyncLock m_items
            m_items.Add(bar)
        End SyncLock
        Save()
        Changed()
        Return bar
    End Function

    Friend Sub Remove(ByVal bar As CommandBar)
        RemoveItem(bar)
        Save()
        Changed()
    End Sub
End Class

Public Class CommandBar
    Private ReadOnly m_parent As CommandBars
    Private m_name As String = ""
    Private m_visible As Boolean = True
    Private m_position As MsoBarPosition = MsoBarPosition.msoBarTop
    Private ReadOnly m_controls As CommandBarControls

    ''' <summary>Not temporary: kept from one session to the next.</summary>
    Friend Kept As Boolean

    Friend Sub New(ByVal parent As CommandBars)
        m_parent = parent
        m_controls = New CommandBarControls()
    End Sub

    Friend Sub Load(ByVal name As String, ByVal visible As Boolean, ByVal position As MsoBarPosition)
        m_name = name
        m_visible = visible
        m_position = position
        Kept = True
    End Sub

    Private Sub Changed()
        m_parent.Save()
        CommandBars.Changed()
    End Sub

    Public Property Name() As String
        Get
            Return m_name
        End Get
        Set(ByVal value As String)
            m_name = value : Changed()
        End Set
    End Property

    Public Property Visible() As Boolean
        Get
            Return m_visible
        End Get
        Set(ByVal value As Boolean)
            m_visible = value : Changed()
        End Set
    End Property

    Friend Property Position() As MsoBarPosition
        Get
            Return m_position
        End Get
        Set(ByVal value As MsoBarPosition)
            m_position = value : Changed()
        End Set
    End Property

    Public ReadOnly Property Controls() As CommandBarControls
        Get
            Return m_controls
        End Get
    End Property

    Public Sub Delete()
        m_parent.Remove(Me)
    End Sub
End Class

''' <summary>The controls of a bar or of a popup, by caption or by position.</summary>
Public Class CommandBarControls
    Inherits NamedList(Of CommandBarControl)

    Friend Sub New()
        MyBase.New("control", Function(ctl As CommandBarControl) ctl.Caption)
    End Sub

    Public Function Add(Optional ByVal Type As Object = Nothing, Optional ByVal Id As Object = Nothing, Optional ByVal Parameter As Object = Nothing, Optional ByVal Before As Object = Nothing, Optional ByVal Temporary As Object = Nothing) As CommandBarControl
        Dim ctl As CommandBarControl
        If Type IsNot Nothing AndAlso Not TypeOf Type Is Reflection.Missing AndAlso CInt(Type) = MsoControlType.msoControlPopup Then
            ctl = New CommandBarPopup()
        Else
            ctl = New CommandBarButton()
        End If
        SyncLock m_items
            m_items.Add(ctl)
        End SyncLock
        CommandBars.Changed()
        Return ctl
    End Function
End Class

''' <summary>What buttons and popups share.</summary>
Public MustInherit Class CommandBarControl
    Private m_caption As String = ""
    Private m_enabled As Boolean = True
    Private m_visible As Boolean = True

    Public Property Caption() As String
        Get
            Return m_caption
        End Get
        Set(ByVal value As String)
            m_caption = value : CommandBars.Changed()
        End Set
    End Property

    Public Property Enabled() As Boolean
        Get
            Return m_enabled
        End Get
        Set(ByVal value As Boolean)
            m_enabled = value : CommandBars.Changed()
        End Set
    End Property

    Public Property Visible() As Boolean
        Get
            Return m_visible
        End Get
        Set(ByVal value As Boolean)
            m_visible = value : CommandBars.Changed()
        End Set
    End Property

    ''' <summary>Runs the control as a click would.</summary>
    Public MustOverride Sub Execute()
End Class

Public Delegate Sub _CommandBarButtonEvents_ClickEventHandler(ByVal Ctrl As CommandBarButton, ByRef CancelDefault As Boolean)

Public Class CommandBarButton
    Inherits CommandBarControl

    Public Event Click As _CommandBarButtonEvents_ClickEventHandler

    Public Overrides Sub Execute()
        Dim cancel As Boolean = False
        RaiseEvent Click(Me, cancel)
    End Sub
End Class

Public Class CommandBarPopup
    Inherits CommandBarControl

    Private ReadOnly m_controls As New CommandBarControls()

    Public ReadOnly Property Controls() As CommandBarControls
        Get
            Return m_controls
        End Get
    End Property

    Public Overrides Sub Execute()
    End Sub
End Class

''' <summary>The COM add-ins the host has loaded, by ProgID or by position.</summary>
Public Class COMAddIns
    Inherits NamedList(Of COMAddIn)

    Public Sub New()
        MyBase.New("add-in", Function(a As COMAddIn) a.ProgID)
    End Sub

    ''' <summary>Host side: lists an add-in the host is loading, and returns its entry.</summary>
    Public Function Register(ByVal ProgID As String, ByVal Guid As String, ByVal Description As String) As COMAddIn
        Dim a As New COMAddIn(ProgID)
        SyncLock m_items
            m_items.Add(a)
        End SyncLock
        Return a
    End Function
End Class

''' <summary>One loaded add-in; also what the host passes to OnConnection as AddInInst.</summary>
Public Class COMAddIn
    Private ReadOnly m_progId As String

    Friend Sub New(ByVal progId As String)
        m_progId = progId
    End Sub

    Public ReadOnly Property ProgID() As String
        Get
            Return m_progId
        End Get
    End Property

    Public Property Connect As Boolean
    ''' <summary>What the add-in publishes for outside code.</summary>
    Public Property [Object] As Object
End Class
