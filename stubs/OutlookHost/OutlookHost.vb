' Stand-in for Outlook itself (the host program of COM add-ins). Usage:
'   mono OutlookHost.exe <store folder> [<ProgId> ...]
' Opens the mail store folder through the Outlook9 stand-in, adds each ProgId given to Outlook's
' add-in list (HKCU\Software\Microsoft\Office\Outlook\Addins\<ProgId>, LoadBehavior 3), loads
' each add-in listed there with LoadBehavior 3 as Outlook loads an add-in
' (HKCU\Software\Classes\<ProgId>\CLSID, then CLSID\{guid}\InprocServer32: Class, Assembly,
' CodeBase as Regasm wrote them), calls OnConnection and OnStartupComplete, shows the
' explorer with the add-ins' command bars and runs a WinForms message loop. It reads commands on
' standard input, one a line; every answer ends with a line starting "ok" or "error" (rows before
' it are tab-separated). Startup answers one line per add-in, then "ready".
'   folders                    rows: folder, items, unread
'   list <folder>              rows: n, subject, sender, read|unread, file
'   deliver <file> <folder>    copies the mail file into the folder; ItemAdd fires
'   select <folder> <n,...>    shows the folder in the explorer, selects items n (from 1, as list)
'   click <caption>            clicks a toolbar button; else a button, check box or link of the
'                              newest open window with that text ("&" ignored, any case)
'   pick [<folder>]            the folder the next PickFolder answers (none: it cancels)
'   forms                      rows: the open windows' titles
'   wait [<ms>]                until the UI thread answers and the process used no CPU for <ms>
'                              (default 1000) in a row; at most 60 s
'   quit                       explorer Close, OnBeginShutdown, OnDisconnection, exit
' A command that opens a modal window answers once the window waits for input.
Imports System
Imports System.Collections.Generic
Imports System.Configuration
Imports System.Diagnostics
Imports System.IO
Imports System.Reflection
Imports System.Text.RegularExpressions
Imports System.Threading
Imports System.Windows.Forms
Imports Microsoft.Win32

Module OutlookHost

    Private m_app As Outlook9.Application
    Private m_form As ExplorerForm
    Private m_storePath As String
    Private m_progIds As String()
    Private ReadOnly m_addIns As New List(Of Extensibility.IDTExtensibility2)
    ' Commands running on the UI thread, newest last; the Idle event marks the newest one.
    Private ReadOnly m_running As New Stack(Of CommandState)
    Private ReadOnly m_out As TextWriter = Console.Out

    Private Class CommandState
        Public ReadOnly Done As New ManualResetEvent(False)
        Public Idle As Boolean
        Public Result As String
    End Class

    <STAThread()>
    Function Main(ByVal args As String()) As Integer
        If args.Length < 1 Then
            Console.Error.WriteLine("Usage: OutlookHost.exe <store folder> [<ProgId> ...]")
            Return 1
        End If
        m_storePath = args(0)
        ' Outlook's add-in list: a ProgId given here is added as the COM Add-Ins dialog adds one,
        ' and each add-in listed there to load at start (LoadBehavior 3) is loaded.
        Dim addIns As RegistryKey = Registry.CurrentUser.CreateSubKey("Software\Microsoft\Office\Outlook\Addins")
        For i As Integer = 1 To args.Length - 1
            Dim entry As RegistryKey = addIns.CreateSubKey(args(i))
            entry.SetValue("LoadBehavior", 3)
            ' Saved at once: Mono's registry shows a key to a later read through another path
            ' (the add-in's "Software\\...") only once it is on disk.
            entry.Flush()
        Next
        Dim listed As New List(Of String)
        ' Only this per-user list is read, while Outlook also loads add-ins listed under HKLM;
        ' only a LoadBehavior of exactly 3 loads, and a missing value reads as 0.
        For Each progId As String In addIns.GetSubKeyNames()
            If CInt(addIns.OpenSubKey(progId).GetValue("LoadBehavior", 0)) = 3 Then listed.Add(progId)
        Next
        m_progIds = listed.ToArray()
        Application.SetUnhandledExceptionMode(UnhandledExceptionMode.CatchException)
        AddHandler Application.ThreadException, Sub(s As Object, e As ThreadExceptionEventArgs) Console.Error.WriteLine("Unhandled: " & e.Exception.ToString())
        AddHandler Application.Idle, AddressOf OnIdle
        SynchronizationContext.SetSynchronizationContext(New WindowsFormsSynchronizationContext())
        Dim user As String = ConfigurationManager.AppSettings("OutlookHost.UserAddress")
        m_app = New Outlook9.Application(m_storePath, If(user, "user@localhost"))
        m_form = New ExplorerForm(m_app.ActiveExplorer())
        AddHandler m_form.Shown, AddressOf Startup
        Application.Run(m_form)
        Return 0
    End Function

    Private Sub OnIdle(ByVal sender As Object, ByVal e As EventArgs)
        SyncLock m_running
            If m_running.Count > 0 Then m_running.Peek().Idle = True
        End SyncLock
    End Sub

    ''' <summary>Loads the add-ins once the explorer shows, then starts reading commands.</summary>
    Private Sub Startup(ByVal sender As Object, ByVal e As EventArgs)
        Dim custom As Array = New Object() {}
        For Each progId As String In m_progIds
            Try
                Dim addIn As Extensibility.IDTExtensibility2 = Nothing
                Dim entry As Office9.COMAddIn = Nothing
                CreateAddIn(progId, addIn, entry)
                addIn.OnConnection(m_app, Extensibility.ext_ConnectMode.ext_cm_Startup, entry, custom)
                entry.Connect = True
                m_addIns.Add(addIn)
                Answer("loaded " & progId)
            Catch ex As Exception
                Console.Error.WriteLine(ex.ToString())
                Answer("error " & progId & ": " & ex.Message)
            End Try
        Next
        For Each addIn As Extensibility.IDTExtensibility2 In m_addIns
            Try
                addIn.OnStartupComplete(custom)
            Catch ex As Exception
                Console.Error.WriteLine(ex.ToString())
            End Try
        Next
        Answer("ready")
        Dim reader As New Thread(AddressOf ReadCommands)
        reader.IsBackground = True
        reader.Start()
    End Sub

    ''' <summary>Creates the add-in a ProgId is registered for, as COM does for Outlook.</summary>
    Private Sub CreateAddIn(ByVal progId As String, ByRef addIn As Extensibility.IDTExtensibility2, ByRef entry As Office9.COMAddIn)
        ' Only HKCU\Software\Classes is searched, whereas COM looks through HKEY_CLASSES_ROOT and
        ' so also finds machine-wide registrations.
        Dim classes As RegistryKey = Registry.CurrentUser.OpenSubKey("Software").OpenSubKey("Classes")
        Dim progKey As RegistryKey = If(classes Is Nothing, Nothing, classes.OpenSubKey(progId))
        If progKey Is Nothing OrElse progKey.OpenSubKey("CLSID") Is Nothing Then Throw New ApplicationException("not registered (no HKCU\Software\Classes\" & progId & "\CLSID)")
        Dim clsid As String = CStr(progKey.OpenSubKey("CLSID").GetValue(""))
        Dim server As RegistryKey = classes.OpenSubKey("CLSID").OpenSubKey(clsid).OpenSubKey("InprocServer32")
        Dim className As String = CStr(server.GetValue("Class"))
        Dim asmName As String = CStr(server.GetValue("Assembly"))
        Dim codeBase As String = CStr(server.GetValue("CodeBase"))
        Dim asm As [Assembly]
        ' The class is made straight from the assembly by reflection, and the InprocServer32
        ' default value, ThreadingModel and RuntimeVersion are never read, so no COM activation
        ' happens and the add-in runs on this UI thread in this runtime.
        If Not String.IsNullOrEmpty(codeBase) Then
            asm = [Assembly].LoadFrom(New Uri(codeBase).LocalPath)
        Else
            asm = [Assembly].Load(asmName)
        End If
        addIn = DirectCast(Activator.CreateInstance(asm.GetType(className, True)), Extensibility.IDTExtensibility2)
        entry = m_app.COMAddIns.Register(progId, clsid, className)
    End Sub

    Private Sub Answer(ByVal line As String)
        SyncLock m_out
            m_out.WriteLine(line)
            m_out.Flush()
        End SyncLock
    End Sub

    Private Sub ReadCommands()
        Do
            Dim line As String = Console.In.ReadLine()
            ' End of standard input acts as quit, so the add-ins still get their shutdown calls.
            If line Is Nothing Then line = "quit"
            If line.Trim() = "" Then Continue Do
            Dim reply As String
            Try
                reply = Execute(line)
            Catch ex As Exception
                reply = "error " & ex.Message
            End Try
            Answer(reply)
            If reply = "ok bye" Then Environment.Exit(0)
        Loop
    End Sub

    ''' <summary>Runs a command on the UI thread; answers when it ends or when a modal window it
    ''' opened waits for input.</summary>
    Private Function OnUi(ByVal work As Func(Of String)) As String
        Dim state As New CommandState()
        ' A modal window opened by work runs a nested message loop inside it, so Done stays unset;
        ' Application.Idle fires in that loop and marks the newest state on m_running, which lets
        ' the reader thread answer while the command is still running.
        m_form.BeginInvoke(New MethodInvoker(Sub()
                                                 SyncLock m_running
                                                     m_running.Push(state)
                                                 End SyncLock
                                                 Try
                                                     state.Result = work()
                                                 Catch ex As Exception
                                                     Console.Error.WriteLine(ex.ToString())
                                                     state.Result = "error " & ex.Message
                                                 End Try
                                                 SyncLock m_running
                                                     m_running.Pop()
                                                 End SyncLock
                                                 state.Done.Set()
                                             End Sub))
        Do
            If state.Done.WaitOne(50) Then Return state.Result
            If state.Idle Then Return "ok (window open: " & NewestForm() & ")"
        Loop
    End Function

    Private Function NewestForm() As String
        Dim title As String = ""
        m_form.Invoke(New MethodInvoker(Sub()
                                            If Application.OpenForms.Count > 0 Then title = Application.OpenForms(Application.OpenForms.Count - 1).Text
                                        End Sub))
        Return title
    End Function

    Private Function Execute(ByVal line As String) As String
        Dim tokens As New List(Of String)
        ' A quoted run keeps its spaces: list "Sent Items" gives the tokens list and Sent Items,
        ' so rest is Sent Items.
        For Each m As Match In Regex.Matches(line, """([^""]*)""|(\S+)")
            tokens.Add(If(m.Groups(1).Success, m.Groups(1).Value, m.Groups(2).Value))
        Next
        Dim cmd As String = tokens(0).ToLowerInvariant()
        Dim rest As String = String.Join(" ", tokens.GetRange(1, tokens.Count - 1).ToArray())
        Select Case cmd
            Case "folders"
                Return OnUi(AddressOf ListFolders)
            Case "list"
                Return OnUi(Function() ListFolder(rest))
            Case "deliver"
                If tokens.Count < 3 Then Return "error usage: deliver <file> <folder>"
                Dim file As String = Path.GetFullPath(tokens(1))
                Dim folder As String = String.Join(" ", tokens.GetRange(2, tokens.Count - 2).ToArray())
                Return OnUi(Function() Deliver(file, folder))
            Case "select"
                Dim picks As String = ""
                ' The last token is taken as item numbers only when a folder name comes before it:
                ' select Inbox 1,3 picks items 1 and 3, while select Inbox passes an empty
                ' selection.
                If tokens.Count > 2 AndAlso Regex.IsMatch(tokens(tokens.Count - 1), "^[\d,]+$") Then
                    picks = tokens(tokens.Count - 1)
                    tokens.RemoveAt(tokens.Count - 1)
                End If
                Dim folder As String = String.Join(" ", tokens.GetRange(1, tokens.Count - 1).ToArray())
                Return OnUi(Function() SelectItems(folder, picks))
            Case "click"
                Return OnUi(Function() Click(rest))
            Case "pick"
                Return OnUi(Function() Pick(rest))
            Case "forms"
                Return OnUi(AddressOf ListForms)
            Case "wait"
                Return Settle(If(rest = "", 1000, CInt(rest)))
            Case "quit"
                Return OnUi(AddressOf Quit)
            Case Else
                Return "error unknown command: " & cmd
        End Select
    End Function

    Private Function Folder(ByVal name As String) As Outlook9.MAPIFolder
        Dim f As Outlook9.MAPIFolder = m_app.Session.FolderByPath(name, False)
        If f Is Nothing Then Throw New ApplicationException("no folder " & name)
        Return f
    End Function

    Private Function ListFolders() As String
        Dim n As Integer = 0
        For Each f As Outlook9.MAPIFolder In m_app.Session.Folders
            Dim unread As Integer = 0, count As Integer = 0
            For Each item As Object In f.Items
                count += 1
                If CBool(CallByName(item, "UnRead", CallType.Get)) Then unread += 1
            Next
            Answer(f.Name & vbTab & count & vbTab & unread)
            n += 1
        Next
        Return "ok " & n & " folders"
    End Function

    Private Function ListFolder(ByVal name As String) As String
        Dim n As Integer = 0
        For Each item As Object In Folder(name).Items
            n += 1
            If TypeOf item Is Outlook9.ContactItem Then
                Dim c As Outlook9.ContactItem = DirectCast(item, Outlook9.ContactItem)
                Answer(n & vbTab & c.FullName & vbTab & c.Email1Address & vbTab & "read" & vbTab & "")
            Else
                Dim m As Outlook9.MailItem = DirectCast(item, Outlook9.MailItem)
                Answer(n & vbTab & m.Subject & vbTab & m.SenderEmailAddress & vbTab & If(m.UnRead, "unread", "read") & vbTab & Path.GetFileName(m.FilePath))
            End If
        Next
        Return "ok " & n & " items"
    End Function

    Private Function Deliver(ByVal file As String, ByVal name As String) As String
        If Not IO.File.Exists(file) Then Return "error no file " & file
        Dim f As Outlook9.MAPIFolder = m_app.Session.FolderByPath(name, True)
        Dim target As String = Outlook9.Application.FreeName(f.FullPath, Path.GetFileName(file))
        IO.File.Copy(file, target)
        f.ItemArrived(target)
        Return "ok delivered " & f.FolderPath & "/" & Path.GetFileName(target)
    End Function

    Private Function SelectItems(ByVal name As String, ByVal picks As String) As String
        Dim f As Outlook9.MAPIFolder = Folder(name)
        Dim all As New List(Of Object)
        For Each item As Object In f.Items
            all.Add(item)
        Next
        Dim chosen As New List(Of Object)
        For Each p As String In picks.Split(","c)
            If p = "" Then Continue For
            Dim n As Integer = CInt(p)
            If n < 1 OrElse n > all.Count Then Return "error no item " & n & " in " & name
            chosen.Add(all(n - 1))
        Next
        Dim explorer As Outlook9.ExplorerClass = m_app.ActiveExplorer()
        explorer.CurrentFolder = f
        explorer.SetSelection(chosen)
        m_form.ShowFolder()
        Return "ok " & chosen.Count & " selected in " & f.FolderPath
    End Function

    Private Function Plain(ByVal caption As String) As String
        Return caption.Replace("&", "").Trim()
    End Function

    Private Function FindButton(ByVal controls As Office9.CommandBarControls, ByVal caption As String) As Office9.CommandBarControl
        For Each c As Office9.CommandBarControl In controls
            If TypeOf c Is Office9.CommandBarButton AndAlso String.Equals(Plain(c.Caption), caption, StringComparison.OrdinalIgnoreCase) Then Return c
            If TypeOf c Is Office9.CommandBarPopup Then
                Dim inner As Office9.CommandBarControl = FindButton(DirectCast(c, Office9.CommandBarPopup).Controls, caption)
                If inner IsNot Nothing Then Return inner
            End If
        Next
        Return Nothing
    End Function

    Private Function FindControl(ByVal parent As Control, ByVal caption As String) As Control
        For Each c As Control In parent.Controls
            If (TypeOf c Is ButtonBase OrElse TypeOf c Is LinkLabel) AndAlso c.Visible AndAlso String.Equals(Plain(c.Text), caption, StringComparison.OrdinalIgnoreCase) Then Return c
            Dim inner As Control = FindControl(c, caption)
            If inner IsNot Nothing Then Return inner
        Next
        Return Nothing
    End Function

    Private Function Click(ByVal caption As String) As String
        caption = Plain(caption)
        Dim explorer As Outlook9.ExplorerClass = m_app.ActiveExplorer()
        If explorer IsNot Nothing Then
            For Each bar As Office9.CommandBar In explorer.CommandBars
                If Not bar.Visible Then Continue For
                Dim button As Office9.CommandBarControl = FindButton(bar.Controls, caption)
                If button Is Nothing Then Continue For
                If Not button.Visible OrElse Not button.Enabled Then Return "error button " & caption & " is " & If(button.Visible, "disabled", "hidden")
                button.Execute()
                Return "ok clicked " & caption
            Next
        End If
        For i As Integer = Application.OpenForms.Count - 1 To 0 Step -1
            Dim form As Form = Application.OpenForms(i)
            If form Is m_form Then Continue For
            Dim c As Control = FindControl(form, caption)
            If c Is Nothing Then Continue For
            If Not c.Enabled Then Return "error " & caption & " is disabled in " & form.Text
            If TypeOf c Is CheckBox Then
                DirectCast(c, CheckBox).Checked = Not DirectCast(c, CheckBox).Checked
                Return "ok " & caption & " " & If(DirectCast(c, CheckBox).Checked, "checked", "unchecked") & " in " & form.Text
            ElseIf TypeOf c Is LinkLabel Then
                Dim link As LinkLabel = DirectCast(c, LinkLabel)
                ' LinkLabel has no public click method, so its protected OnLinkClicked is called
                ' by reflection with the first link.
                GetType(LinkLabel).GetMethod("OnLinkClicked", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(link, New Object() {New LinkLabelLinkClickedEventArgs(link.Links(0))})
            ElseIf TypeOf c Is RadioButton Then
                DirectCast(c, RadioButton).PerformClick()
            ElseIf TypeOf c Is IButtonControl Then
                DirectCast(c, IButtonControl).PerformClick()
            End If
            Return "ok clicked " & caption & " in " & form.Text
        Next
        Return "error no button " & caption
    End Function

    Private Function Pick(ByVal name As String) As String
        If name = "" Then
            m_app.Session.NextPick = Nothing
            Return "ok the next pick cancels"
        End If
        m_app.Session.NextPick = Folder(name)
        Return "ok the next pick answers " & m_app.Session.NextPick.FolderPath
    End Function

    Private Function ListForms() As String
        For Each f As Form In Application.OpenForms
            Answer(f.Text)
        Next
        Return "ok " & Application.OpenForms.Count & " windows"
    End Function

    ''' <summary>Waits for the add-in's work: the UI thread answers and the process has used no
    ''' CPU for quietMs in a row (at most 60 s).</summary>
    Private Function Settle(ByVal quietMs As Integer) As String
        Dim watch As Stopwatch = Stopwatch.StartNew()
        Dim quiet As Integer = 0
        Dim me_ As Process = Process.GetCurrentProcess()
        Do
            OnUi(Function() "ok")
            me_.Refresh()
            Dim before As TimeSpan = me_.TotalProcessorTime
            Thread.Sleep(200)
            me_.Refresh()
            ' A 200 ms sample counts as quiet when the process used under 20 ms of CPU in it; with
            ' quietMs 1000, five quiet samples in a row answer ok idle, and one busy sample
            ' restarts the count.
            If (me_.TotalProcessorTime - before).TotalMilliseconds < 20 Then quiet += 200 Else quiet = 0
            If quiet >= quietMs Then Return "ok idle"
            If watch.Elapsed.TotalSeconds > 60 Then Return "ok still busy after 60 s"
        Loop
    End Function

    Private Function Quit() As String
        Dim custom As Array = New Object() {}
        Dim explorer As Outlook9.ExplorerClass = m_app.ActiveExplorer()
        If explorer IsNot Nothing Then explorer.Close()
        For Each addIn As Extensibility.IDTExtensibility2 In m_addIns
            Try
                addIn.OnBeginShutdown(custom)
            Catch ex As Exception
                Console.Error.WriteLine(ex.ToString())
            End Try
        Next
        For Each addIn As Extensibility.IDTExtensibility2 In m_addIns
            Try
                addIn.OnDisconnection(Extensibility.ext_DisconnectMode.ext_dm_HostShutdown, custom)
            Catch ex As Exception
                Console.Error.WriteLine(ex.ToString())
            End Try
        Next
        For Each entry As Office9.COMAddIn In m_app.COMAddIns
            entry.Connect = False
        Next
        Return "ok bye"
    End Function

End Module
