Imports System.Runtime.InteropServices

' A COM-visible class of this test assembly: copied as TormeFen.dll, it is what Form1 registers.
<ComVisible(True), ProgId("RegisterComponents.Tests.Probe"), Guid("5B1D6A2E-4C3F-4F7A-9D2B-0A1B2C3D4E5F")>
Public Class Probe
End Class

Public Class RegisterTests

    Shared ReadOnly dir As String = Path.GetDirectoryName(GetType(Form1).Assembly.Location)

    ' Shows Form1 as modRegister.main does, closing any message box it shows; gives their texts.
    Shared Function ShowForm1(workDir As String) As String
        Dim messages As String = ""
        Dim timer As New Timer With {.Interval = 200}
        AddHandler timer.Tick, Sub()
                                   For Each f As Form In Application.OpenForms
                                       If f.GetType().Name = "MessageBoxForm" Then
                                           ' Mono's message box keeps its text in this field.
                                           messages &= f.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(f) & "|"
                                           f.Close()
                                           Exit For
                                       End If
                                   Next
                               End Sub
        Dim previous As String = Environment.CurrentDirectory
        Environment.CurrentDirectory = workDir
        Try
            timer.Start()
            Dim done As Boolean = False
            Dim watchdog As New Threading.Timer(Sub() If Not done Then Environment.FailFast("Form1 never ended"), Nothing, 60000, -1)
            Using form As New Form1
                form.ShowDialog()
            End Using
            done = True
        Finally
            timer.Stop()
            Environment.CurrentDirectory = previous
        End Try
        Return messages
    End Function

    Shared Function RegasmRunning() As Boolean
        For Each strProcess As String In Directory.GetDirectories("/proc")
            Try
                If File.ReadAllText(Path.Combine(strProcess, "cmdline")).Contains("Regasm.exe") Then Return True
            Catch ex As Exception
                ' The process ended while it was looked at.
            End Try
        Next
        Return False
    End Function

    <Fact>
    Public Sub LoadRunsRegasmTwiceBesideTheProgramAndEnds()
        ' Started from another folder, as a shortcut does: the DLL beside the program is registered.
        File.Copy(GetType(Probe).Assembly.Location, Path.Combine(dir, "TormeFen.dll"), True)

        Assert.Equal("", ShowForm1(Path.GetTempPath()))

        ' The form ends once the /codebase run has exited; the first run, which nothing waits for,
        ' may still be saving: both have ended before what they registered is read.
        Dim deadline As Date = Now.AddSeconds(30)
        Do While RegasmRunning() AndAlso Now < deadline
            Threading.Thread.Sleep(100)
        Loop
        Dim server As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\Classes\CLSID\{5B1D6A2E-4C3F-4F7A-9D2B-0A1B2C3D4E5F}\InprocServer32")
        Assert.Equal("RegisterComponents.Tests.Probe", server.GetValue("Class"))
        Assert.EndsWith("/TormeFen.dll", server.GetValue("CodeBase").ToString())
    End Sub

    <Fact>
    Public Sub LoadWithoutRegasmSaysSoAndEnds()
        Dim regasm As String = Path.Combine(dir, "Regasm.exe")
        File.Move(regasm, regasm & ".away")
        Try
            Dim messages As String = ShowForm1(Path.GetTempPath())
            Assert.Contains("Unable to register Outlook Toolbar.  Please contact technical support", messages)
        Finally
            File.Move(regasm & ".away", regasm)
        End Try
    End Sub

End Class
