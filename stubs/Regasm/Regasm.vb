' Stand-in for the .NET Framework's COM registration tool, Regasm.exe, which Mono does not have.
' "Regasm.exe <assembly> [/codebase]" writes, for each public class of the assembly that has a
' ProgId and a Guid attribute, the per-user COM registration in Mono's registry:
'   HKCU\Software\Classes\<ProgId>\CLSID = {guid}
'   HKCU\Software\Classes\CLSID\{guid}\InprocServer32: Class, Assembly, and with /codebase CodeBase.
Imports System
Imports System.IO
Imports System.Reflection
Imports System.Runtime.InteropServices
Imports Microsoft.Win32

Module Regasm

    Function Main(ByVal args As String()) As Integer
        If args.Length = 0 Then
            Console.Error.WriteLine("Usage: Regasm.exe AssemblyPath [/codebase]")
            Return 1
        End If
        Dim path As String = System.IO.Path.GetFullPath(args(0))
        Dim codeBase As Boolean = Array.Exists(args, Function(a) a.ToLower() = "/codebase")
        If Not File.Exists(path) Then
            Console.Error.WriteLine("RegAsm : error RA0000 : Unable to locate input assembly '" & args(0) & "' or one of its dependencies.")
            Return 100
        End If
        Dim asm As [Assembly]
        Dim types As Type()
        Try
            asm = [Assembly].LoadFrom(path)
            types = asm.GetExportedTypes()
        Catch ex As Exception
            Console.Error.WriteLine("RegAsm : error RA0000 : " & ex.Message)
            Return 100
        End Try
        Dim count As Integer = 0
        ' RegisterComponents starts its two runs without waiting: each Mono process saves its own
        ' copy of a key's values, so two at once would drop each other's. One run at a time, each
        ' reading the keys after the other has saved them.
        Dim lockFile As String = System.IO.Path.Combine(System.IO.Path.GetTempPath(), "Regasm.lock")
        Dim lockUntil As Date = Now.AddSeconds(30)
        Dim held As FileStream = Nothing
        Do Until held IsNot Nothing OrElse Now > lockUntil
            Try
                held = New FileStream(lockFile, FileMode.CreateNew, FileAccess.Write, FileShare.None, 1, FileOptions.DeleteOnClose)
            Catch ex As IOException
                Threading.Thread.Sleep(50)
            End Try
        Loop
        For Each t As Type In types
            Dim progId As ProgIdAttribute = Attribute.GetCustomAttribute(t, GetType(ProgIdAttribute))
            Dim guid As GuidAttribute = Attribute.GetCustomAttribute(t, GetType(GuidAttribute))
            If Not t.IsClass OrElse progId Is Nothing OrElse guid Is Nothing Then Continue For
            Dim clsid As String = "{" & New Guid(guid.Value).ToString().ToUpper() & "}"
            Dim classes As RegistryKey = Registry.CurrentUser.CreateSubKey("Software").CreateSubKey("Classes")
            Dim progKey As RegistryKey = classes.CreateSubKey(progId.Value).CreateSubKey("CLSID")
            progKey.SetValue("", clsid)
            Dim server As RegistryKey = classes.CreateSubKey("CLSID").CreateSubKey(clsid).CreateSubKey("InprocServer32")
            server.SetValue("", "mscoree.dll")
            server.SetValue("Class", t.FullName)
            server.SetValue("Assembly", asm.FullName)
            If codeBase Then server.SetValue("CodeBase", New Uri(path).AbsoluteUri)
            progKey.Flush()
            server.Flush()
            count += 1
        Next
        If held IsNot Nothing Then held.Dispose()
        Console.WriteLine("Types registered successfully: " & count)
        Return 0
    End Function

End Module
