Option Explicit On

Module modRegister
    <STAThread()> _
    Public Sub main()

        Try
            Dim DLLRegistrationProcess As New Form1
            ' ShowDialog blocks until the form closes; any exception is swallowed, so failures end
            ' silently.
            DLLRegistrationProcess.ShowDialog()
        Catch ex As Exception
        End Try

    End Sub

    Public Function getExePath()
        ' /// <summary>
        ' /// Gets the directory in which the executing assembly is located.
        ' /// </summary>
        Dim sPath As String
        Dim asm As System.Reflection.Assembly
        asm = System.Reflection.Assembly.GetExecutingAssembly()
        sPath = asm.Location

        ' Strip off the executable name.
        Dim i As Integer
        ' InStrRev gives 0 when there is no backslash; otherwise the path is cut after the last
        ' one, keeping the trailing backslash so a file name can be appended, e.g.
        ' "C:\Setup\Reg.exe" gives "C:\Setup\".
        i = InStrRev(sPath, System.IO.Path.DirectorySeparatorChar)
        If i > 0 Then
            Return Left(sPath, i)
        Else
            Return sPath & "\"
        End If

    End Function
End Module

Public Class Form1

    Public Sub New()
        MyBase.New()

        InitializeComponent()

    End Sub

    Dim bolFailed As Boolean

    '--------------------------------- StartProcess1 -----------------------------------------

    Sub StartProcess1(ByVal Path As String, ByVal strArgs As String)

        If System.IO.File.Exists(Path) = False Then
            bolFailed = True
            MsgBox("Unable to register Outlook Toolbar.  Please contact technical support")
            Me.Close()
            Exit Sub
        End If

        Dim StartedProcess As New Process

        ' Without this the Exited handler is never raised.
        StartedProcess.EnableRaisingEvents = True
        AddHandler StartedProcess.Exited, AddressOf Me.OnProcess1Exit

        StartedProcess.StartInfo.FileName = Path

        ' Make it so the client doesn't see the process run
        StartedProcess.StartInfo.WindowStyle = ProcessWindowStyle.Minimized

        StartedProcess.StartInfo.Arguments = strArgs

        ' If the tool cannot be started, the system shows its own error dialog.
        StartedProcess.StartInfo.ErrorDialog = True
        ' Start
        StartedProcess.Start()

    End Sub

    '--------------------------------- OnProcess1Exit -----------------------------------------

    Sub OnProcess1Exit(ByVal sender As Object, ByVal e As System.EventArgs)

        Dim StartedProcess As Process
        StartedProcess = CType(sender, Process)

        StartedProcess.Dispose()
        StartedProcess = Nothing

    End Sub

    '--------------------------------- StartProcess2 -----------------------------------------

    Sub StartProcess2(ByVal Path As String, ByVal strArgs As String)

        If System.IO.File.Exists(Path) = False Then
            MsgBox("Unable to register Outlook Toolbar.  Please contact technical support")
            Me.Close()
            Exit Sub
        End If

        Dim StartedProcess As New Process

        StartedProcess.EnableRaisingEvents = True
        ' Exited is raised on the form's thread, so its handler may close the form.
        StartedProcess.SynchronizingObject = Me
        AddHandler StartedProcess.Exited, AddressOf Me.OnProcess2Exit

        StartedProcess.StartInfo.FileName = Path

        ' Make it so the client doesn't see the process run
        StartedProcess.StartInfo.WindowStyle = ProcessWindowStyle.Minimized

        StartedProcess.StartInfo.Arguments = strArgs

        StartedProcess.StartInfo.ErrorDialog = True
        ' Start
        StartedProcess.Start()

    End Sub

    '--------------------------------- OnProcess2Exit -----------------------------------------

    Sub OnProcess2Exit(ByVal sender As Object, ByVal e As System.EventArgs)

        Dim StartedProcess As Process
        StartedProcess = CType(sender, Process)
        ' Only the /codebase run closes the form, which ends ShowDialog in main and so the
        ' program; the first run's exit just disposes its process.
        Me.Close()
        StartedProcess.Dispose()
        StartedProcess = Nothing

    End Sub

    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' The DLL is named by its full path beside the program, whatever the working directory.
        StartProcess1(getExePath & "Regasm.exe", """" & getExePath & "TormeFen.dll""")
        ' Neither call waits for its tool to finish, so both runs can overlap; after a failed
        ' first call the form is closed already.
        If Not bolFailed Then StartProcess2(getExePath & "Regasm.exe", """" & getExePath & "TormeFen.dll"" /codebase")

    End Sub


End Class
