' Stand-in for the Outlook 2000 type library (Outlook9): the explorer window (its command bars,
' current folder and selection), the explorers and inspectors, and the Outlook Bar types the
' add-in declares. OutlookHost shows the explorer and sets its selection ("select" command).
Imports System
Imports System.Collections
Imports System.Collections.Generic

Public Delegate Sub ExplorerEvents_CloseEventHandler()

Public Class ExplorerClass
    Private ReadOnly m_app As Application
    Private ReadOnly m_bars As Office9.CommandBars
    Private m_folder As MAPIFolder
    Private m_selection As New Selection(New List(Of Object)())

    Public Event ExplorerEvents_Event_Close As ExplorerEvents_CloseEventHandler

    Friend Sub New(ByVal app As Application, ByVal folder As MAPIFolder)
        m_app = app
        m_folder = folder
        ' Office keeps the bars that are not temporary from one session to the next.
        m_bars = New Office9.CommandBars(System.IO.Path.Combine(app.StorePath, ".commandbars"))
    End Sub

    Public ReadOnly Property CommandBars() As Office9.CommandBars
        Get
            Return m_bars
        End Get
    End Property

    Public Property CurrentFolder() As MAPIFolder
        Get
            Return m_folder
        End Get
        Set(ByVal value As MAPIFolder)
            m_folder = value
            m_selection = New Selection(New List(Of Object)())
        End Set
    End Property

    Public ReadOnly Property Caption() As String
        Get
            Return m_folder.Name & " - Outlook"
        End Get
    End Property

    ''' <summary>The items selected in the current folder.</summary>
    Public ReadOnly Property Selection() As Selection
        Get
            Return m_selection
        End Get
    End Property

    ''' <summary>Host side: selects these items.</summary>
    Public Sub SetSelection(ByVal items As List(Of Object))
        m_selection = New Selection(items)
    End Sub

    ''' <summary>Closes the explorer: raises its Close event and leaves the explorers.</summary>
    Public Sub Close()
        RaiseEvent ExplorerEvents_Event_Close()
        m_app.Explorers.Remove(Me)
    End Sub
End Class

''' <summary>What the collections here share: Count, the item by position from 1, and For Each,
''' over the items List answers (the kept list, or, in a live collection, read afresh).</summary>
Public MustInherit Class ItemList(Of T)
    Implements IEnumerable

    Friend ReadOnly m_items As List(Of T)

    Friend Sub New(ByVal items As List(Of T))
        m_items = items
    End Sub

    Friend Overridable Function List() As List(Of T)
        Return m_items
    End Function

    Public ReadOnly Property Count() As Integer
        Get
            Return List().Count
        End Get
    End Property

    Default Public Overridable ReadOnly Property Item(ByVal Index As Object) As T
        Get
            Return List()(CInt(Index) - 1)
        End Get
    End Property

    Public Overridable Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Return List().GetEnumerator()
    End Function
End Class

Public Class Selection
    Inherits ItemList(Of Object)

    Friend Sub New(ByVal items As List(Of Object))
        MyBase.New(items)
    End Sub
End Class

Public Class Explorers
    Inherits ItemList(Of ExplorerClass)

    Public Sub New()
        MyBase.New(New List(Of ExplorerClass))
    End Sub

    Friend Sub Add(ByVal e As ExplorerClass)
        m_items.Add(e)
    End Sub

    Friend Sub Remove(ByVal e As ExplorerClass)
        m_items.Remove(e)
    End Sub

    ''' <summary>Walks a copy: an explorer may close on the way.</summary>
    Public Overrides Function GetEnumerator() As IEnumerator
        Return New List(Of ExplorerClass)(m_items).GetEnumerator()
    End Function
End Class

''' <summary>The open item windows: none, this host opens no item windows.</summary>
Public Class Inspectors
    Inherits ItemList(Of Object)

    Public Sub New()
        MyBase.New(New List(Of Object))
    End Sub
End Class

' The Outlook Bar types the add-in declares fields of; it calls no member of them.
Public Class OutlookBarPane
End Class

Public Class OutlookBarGroup
End Class

Public Class OutlookBarShortcuts
End Class

Public Class OutlookBarShortcut
End Class
