' Helpers for the AltaVel tests: the settings, the dialogs the forms open, the service stand-in.
Imports System.IO
Imports System.Net
Imports System.Reflection
Imports Microsoft.Win32

Public Module Support

    Public Sub Seed(ByVal strName As String, ByVal strValue As Object)
        Registry.CurrentUser.CreateSubKey("Software").CreateSubKey("SellaRa").SetValue(strName, strValue)
    End Sub

    Public Function Stored(ByVal strName As String) As Object
        Return Registry.CurrentUser.OpenSubKey("Software").OpenSubKey("SellaRa").GetValue(strName)
    End Function

    ''' <summary>Lets the forms handle their pending messages for a while.</summary>
    Public Sub Pump(Optional ByVal intMs As Integer = 200)
        Dim dtEnd As Date = Now.AddMilliseconds(intMs)
        Do
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        Loop While Now < dtEnd
    End Sub

    Public Function Find(Of T As Control)(ByVal frm As Control, ByVal strName As String) As T
        Return CType(frm.Controls.Find(strName, True)(0), T)
    End Function

    Public Function Click(ByVal frm As Control, ByVal strName As String) As Control
        Dim cmd As Button = Find(Of Button)(frm, strName)
        cmd.PerformClick()
        Return cmd
    End Function

    ''' <summary>AltaVel's modFunctions module (Friend).</summary>
    Public Function ModFunctions() As Type
        Return GetType(AltaVel.frmMain).Assembly.GetType("AltaVel.modFunctions")
    End Function

    Public ReadOnly Property ExeFolder() As String
        Get
            Return Path.GetDirectoryName(GetType(AltaVel.frmMain).Assembly.Location)
        End Get
    End Property

    ' ---- the opt-out service stand-in, started once on a free loopback port ----

    Private mstrServiceUrl As String

    Public Function ServiceUrl() As String
        If mstrServiceUrl Is Nothing Then mstrServiceUrl = StartOptOutService()
        Return mstrServiceUrl
    End Function

    ''' <summary>Points the proxy at strUrl, as AltaVel's App.config does.</summary>
    Public Sub UseService(ByVal strUrl As String)
        mbolServiceSet = True
        PointProxyAt(Of AltaVel.OptOutServices.OptOutNotifier)(strUrl)
    End Sub

    Private mbolServiceSet As Boolean

    ''' <summary>Keeps the proxy off its built-in address when a test has not pointed it yet.</summary>
    Public Sub KeepServiceLocal()
        If Not mbolServiceSet Then UseService(DownUrl)
    End Sub

    ''' <summary>A loopback address where nothing listens: the service is down.</summary>
    Public Const DownUrl As String = "http://127.0.0.1:9/gateway/optoutnotifier.asmx"

End Module

''' <summary>
''' Answers the modal dialogs a form opens while it is alive: each message box is recorded in
''' Messages and answered Yes (or OK); each other dialog gets the next of the answers given.
''' </summary>
Public Class Dialogs
    Implements IDisposable

    Public ReadOnly Messages As New List(Of String)
    Private ReadOnly colAnswers As New Queue(Of Action(Of Form))
    Private ReadOnly colAnswered As New HashSet(Of Form)
    Private WithEvents tmrWatch As New Timer With {.Interval = 50}

    Public Sub New(ByVal ParamArray answers() As Action(Of Form))
        For Each a As Action(Of Form) In answers
            colAnswers.Enqueue(a)
        Next
        tmrWatch.Start()
    End Sub

    ''' <summary>An answer for frmAddEditWhitelist: types strText and presses OK.</summary>
    Public Shared Function Typing(ByVal strText As String) As Action(Of Form)
        Return Sub(frm As Form)
                   Find(Of TextBox)(frm, "txtEmail").Text = strText
                   Click(frm, "cmdOK")
               End Sub
    End Function

    Private Sub tmrWatch_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles tmrWatch.Tick
        For Each frm As Form In Application.OpenForms.Cast(Of Form)().ToList()
            If frm.Modal AndAlso frm.Visible AndAlso colAnswered.Add(frm) Then
                If frm.GetType().Name = "MessageBoxForm" Then
                    Messages.Add(CStr(frm.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(frm)))
                    frm.DialogResult = DialogResult.Yes
                ElseIf colAnswers.Count > 0 Then
                    colAnswers.Dequeue()(frm)
                Else
                    colAnswered.Remove(frm)
                End If
            End If
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        tmrWatch.Stop()
        tmrWatch.Dispose()
    End Sub
End Class
