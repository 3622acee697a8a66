Imports System.Diagnostics
Imports System.Threading
Imports System.Windows.Forms
Imports Microsoft.Win32

' The opt-out service stand-in, running for all tests, and the add-in's proxy pointed at it.
Public Class ServiceFixture
    Public Sub New()
        ' The proxy reads its address from the program's appSettings, here the test runner's.
        PointProxyAt(Of TormeFen.OptOutServices.OptOutNotifier)(StartOptOutService())
    End Sub
End Class

<CollectionDefinition("service")>
Public Class ServiceCollection
    Implements ICollectionFixture(Of ServiceFixture)
End Class

' A store folder under the stand-in Outlook, the add-in's settings cleared, and what a test does
' as the user or as Outlook.
Public Class Store
    Implements IDisposable
    Public Shared ReadOnly Dir As String = Path.GetDirectoryName(GetType(TormeFen.Connect).Assembly.Location)
    Public Shared ReadOnly AltaVel As String = Path.Combine(Dir, "AltaVel.exe")
    Public ReadOnly App As Outlook9.Application
    Public Connect As TormeFen.Connect
    ReadOnly root As String = Path.Combine(Path.GetTempPath(), "tormefen-" & Guid.NewGuid().ToString("N"))
    Shared n As Integer

    Public Sub New()
        Registry.CurrentUser.DeleteSubKeyTree("Software\SellaRa", False)
        For Each f As String In {"urilist.dst", "sellara.log", "altavel.args"}
            File.Delete(Path.Combine(Dir, f))
        Next
        ' AltaVel.exe beside the add-in: here a script noting what it was started with.
        File.WriteAllText(AltaVel, "#!/bin/sh" & vbLf & "echo ""$@"" >> """ & Path.Combine(Dir, "altavel.args") & """" & vbLf)
        Process.Start("chmod", "+x """ & AltaVel & """").WaitForExit()
        App = New Outlook9.Application(root, "me@home.example")
        SetSetting("SpamFolder", "Spam^" & Folder("Spam").EntryID)
    End Sub

    Public Function Setting(ByVal name As String) As String
        Return CStr(Registry.CurrentUser.CreateSubKey("Software\SellaRa").GetValue(name))
    End Function

    Public Sub SetSetting(ByVal name As String, ByVal value As String)
        Registry.CurrentUser.CreateSubKey("Software\SellaRa").SetValue(name, value)
    End Sub

    Public Function Folder(ByVal name As String) As Outlook9.MAPIFolder
        Return App.Session.FolderByPath(name, True)
    End Function

    Public Function Files(ByVal name As String) As String()
        Return Directory.GetFiles(Folder(name).FullPath)
    End Function

    ''' <summary>Writes a mail file into a folder (well-formed headers unless given) and answers its item.</summary>
    Public Function Mail(ByVal folderName As String, ByVal from As String, ByVal body As String, Optional ByVal headers As String = Nothing) As Outlook9.MailItem
        n += 1
        If headers Is Nothing Then headers = "From: " & from & vbCrLf & "To: me@home.example" & vbCrLf & "Subject: mail " & n & vbCrLf &
            "Date: Mon, 14 Dec 2026 10:00:00 +0000" & vbCrLf & "Message-ID: <" & n & "@mail.example>"
        Dim file As String = Path.Combine(Folder(folderName).FullPath, "m" & n & ".eml")
        IO.File.WriteAllText(file, headers & vbCrLf & vbCrLf & body)
        Return Folder(folderName).Items.Cast(Of Outlook9.MailItem)().First(Function(i) i.FilePath = file)
    End Function

    ''' <summary>A mail arriving in a folder: ItemAdd fires.</summary>
    Public Function Deliver(ByVal folderName As String, ByVal from As String, ByVal body As String) As Outlook9.MailItem
        Dim item As Outlook9.MailItem = Mail(folderName, from, body)
        Folder(folderName).ItemArrived(item.FilePath)
        Return item
    End Function

    ''' <summary>Loads the add-in as Outlook does: Connect, with its COMAddIns entry. Unless told
    ''' not to, waits for its start threads (URI list, member status) to end, so that no abort or
    ''' log line of theirs meets a later one (the log file takes one writer at a time).</summary>
    Public Function Load(Optional ByVal settle As Boolean = True) As TormeFen.SellaRaAddIn
        Connect = New TormeFen.Connect
        Dim entry As Office9.COMAddIn = App.COMAddIns.Register("TormeFen.Connect", "{42341A66-1FB3-4b07-8C17-1AB25803398D}", "TormeFen")
        Connect.OnConnection(App, Extensibility.ext_ConnectMode.ext_cm_Startup, entry, Nothing)
        If settle AndAlso File.Exists(AltaVel) Then WaitFor(Function() Setting("URIUpdateDate") = Now.ToShortDateString AndAlso Setting("MemberStatus") <> "")
        Return Connect.GetAddin()
    End Function

    ''' <summary>Waits until n new mails have been checked to the end (the item released and logged).</summary>
    Public Shared Sub WaitForChecked(ByVal n As Integer)
        WaitFor(Function() Log().Split({"Thread Complete End"}, StringSplitOptions.None).Length = n + 1 AndAlso Log().TrimEnd().EndsWith("Parameter name: o"))
    End Sub

    ' The add-in's log, read so as never to stand in the way of its writer.
    Public Shared Function Log() As String
        Using r As New StreamReader(New FileStream(Path.Combine(Dir, "sellara.log"), FileMode.OpenOrCreate, FileAccess.Read, FileShare.ReadWrite))
            Return r.ReadToEnd()
        End Using
    End Function

    Public Function Button(ByVal caption As String, Optional ByVal controls As Office9.CommandBarControls = Nothing) As Office9.CommandBarControl
        If controls Is Nothing Then controls = App.ActiveExplorer.CommandBars("SellaRa").Controls
        For Each c As Office9.CommandBarControl In controls
            If c.Caption = caption Then Return c
            If TypeOf c Is Office9.CommandBarPopup Then
                Dim inner As Office9.CommandBarControl = Button(caption, CType(c, Office9.CommandBarPopup).Controls)
                If inner IsNot Nothing Then Return inner
            End If
        Next
        Return Nothing
    End Function

    Public Sub Click(ByVal caption As String)
        Button(caption).Execute()
    End Sub

    Public Shared Sub WaitFor(ByVal condition As Func(Of Boolean))
        Dim until As Date = Now.AddSeconds(30)
        While Not condition() AndAlso Now < until
            Thread.Sleep(50)
        End While
        Assert.True(condition(), "condition not met in 30 s")
    End Sub

    ''' <summary>The open form of this class name, on whatever thread it runs.</summary>
    Public Shared Function OpenForm(ByVal name As String) As Form
        Try
            For Each f As Form In Application.OpenForms
                If f.GetType().Name = name Then Return f
            Next
        Catch ex As InvalidOperationException
        End Try
        Return Nothing
    End Function

    Public Shared Function Ctl(ByVal form As Form, ByVal name As String) As Control
        Return form.Controls.Find(name, True)(0)
    End Function

    ''' <summary>Runs on the form's own thread.</summary>
    Public Shared Sub OnFormThread(ByVal form As Form, ByVal action As MethodInvoker)
        If Not form.InvokeRequired Then
            action()
        Else
            Assert.True(form.BeginInvoke(action).AsyncWaitHandle.WaitOne(10000), "the form's thread did not answer")
        End If
    End Sub

    Public Shared Sub Press(ByVal form As Form, ByVal name As String)
        OnFormThread(form, Sub() CType(Ctl(form, name), Button).PerformClick())
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If Connect IsNot Nothing AndAlso App.Explorers.Count > 0 Then App.ActiveExplorer.Close()
        For Each name As String In {"frmProcessing", "frmSpamReported", "frmFolders", "frmConfig"}
            Dim f As Form = OpenForm(name)
            If f IsNot Nothing Then OnFormThread(f, AddressOf f.Close)
        Next
        Try
            Directory.Delete(root, True)
        Catch
        End Try
    End Sub
End Class
