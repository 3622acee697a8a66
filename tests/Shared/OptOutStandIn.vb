' Shared by the AltaVel and TormeFen tests (linked into both): the opt-out service stand-in on a
' free loopback port, and the proxy pointed at it.
Imports System.Configuration
Imports System.Diagnostics
Imports System.Net
Imports System.Net.Sockets
Imports System.Reflection

Public Module OptOutStandIn

    ''' <summary>
    ''' Starts OptOutService.exe from beside the test assembly on a free loopback port, stopped when
    ''' the test run ends, and gives the proxy's address on it.
    ''' </summary>
    Public Function StartOptOutService() As String
        Dim l As New TcpListener(IPAddress.Loopback, 0)
        l.Start()
        Dim intPort As Integer = CType(l.LocalEndpoint, IPEndPoint).Port
        l.Stop()
        Dim strExe As String = IO.Path.Combine(IO.Path.GetDirectoryName(GetType(OptOutStandIn).Assembly.Location), "OptOutService.exe")
        Dim objProcess As Process = Process.Start(New ProcessStartInfo("mono", """" & strExe & """ " & intPort) With {.UseShellExecute = False, .RedirectStandardOutput = True})
        AddHandler AppDomain.CurrentDomain.ProcessExit, Sub() objProcess.Kill()
        ' Its first line says it listens; the rest (one a request) is drained so it never blocks.
        Dim evtListening As New Threading.ManualResetEvent(False)
        AddHandler objProcess.OutputDataReceived, Sub(s As Object, e As DataReceivedEventArgs) evtListening.Set()
        objProcess.BeginOutputReadLine()
        evtListening.WaitOne(30000)
        Return "http://127.0.0.1:" & intPort & "/gateway/optoutnotifier.asmx"
    End Function

    ''' <summary>
    ''' Points the proxy TProxy (which reads the appSettings key when it is made) at strUrl, as the
    ''' programs' .config files do; the test process has no such file of its own. Under Mono the
    ''' first proxy hands configuration to System.Web, which keeps one appSettings collection from
    ''' then on: one proxy is made first, then the key is set in that collection.
    ''' </summary>
    Public Sub PointProxyAt(Of TProxy As New)(ByVal strUrl As String)
        Dim objProxy As New TProxy
#Disable Warning BC40000
        Dim colSettings As Specialized.NameValueCollection = ConfigurationSettings.AppSettings
#Enable Warning BC40000
        GetType(Specialized.NameObjectCollectionBase).GetProperty("IsReadOnly", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(colSettings, False)
        colSettings.Set("TormeFen.OptOutServices.OptOutNotifier", strUrl)
    End Sub

End Module
