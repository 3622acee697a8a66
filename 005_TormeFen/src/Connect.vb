' Provides the add-in's connection object, which the host calls through IDTExtensibility2.
' OnConnection keeps the add-in instance and the host application, reads the add-in's ProgID
' through late binding, and publishes this object under that ProgID. It then passes the
' application and ProgID to the SellaRaAddIn held in objOut. OnDisconnection drops these
' references and forces a collection. Any code that reaches this object through COMAddIns can call
' GetAddin to get objOut. Option Strict Off allows the late-bound member calls made on addInInst.
Option Strict Off
Imports Extensibility
Imports System.Runtime.InteropServices
Imports System.Windows.Forms

<GuidAttribute("42341A66-1FB3-4b07-8C17-1AB25803398D"), _
ProgIdAttribute("TormeFen.Connect")> _
Public Class Connect
    Implements Extensibility.IDTExtensibility2

    Dim addInInstance As Object
    ''' <summary>
    ''' Created with the class, so GetAddin returns an instance even before OnConnection runs, and
    ''' Nothing after OnDisconnection clears it.
    ''' </summary>
    Dim objOut As New SellaRaAddIn
    Dim oApp As Outlook9.Application

    Public Sub OnBeginShutdown(ByRef custom As System.Array) Implements Extensibility.IDTExtensibility2.OnBeginShutdown
    End Sub
    Public Sub OnAddInsUpdate(ByRef custom As System.Array) Implements Extensibility.IDTExtensibility2.OnAddInsUpdate
        Debug.WriteLine("Updated Add Ins")
    End Sub

    Public Sub OnStartupComplete(ByRef custom As System.Array) Implements Extensibility.IDTExtensibility2.OnStartupComplete
        Debug.WriteLine("Start Complete")
    End Sub

    Public Sub OnDisconnection(ByVal RemoveMode As Extensibility.ext_DisconnectMode, ByRef custom As System.Array) Implements Extensibility.IDTExtensibility2.OnDisconnection
        Try
            Call DebugWriter("Connect_OnDisConnection", "Start")
            Debug.Write("DISCONNECT START")

            objOut = Nothing
            Call DisposeObject(addInInstance)
            Call DisposeObject(oApp)
            ' Forcing a collection and then waiting for finalizers means objects that are no
            ' longer referenced are finalized before disconnection returns.
            GC.Collect()
            GC.WaitForPendingFinalizers()
            Debug.Write("DISCONNECT END")
            Call DebugWriter("Connect_OnDisConnection", "End")
        Catch ex As Exception
            Call DebugWriter("Error Connect_OnDisConnection", ex.ToString)
        End Try
    End Sub

    Public Sub OnConnection(ByVal application As Object, ByVal connectMode As Extensibility.ext_ConnectMode, ByVal addInInst As Object, ByRef custom As System.Array) Implements Extensibility.IDTExtensibility2.OnConnection
        Dim oProgID As Object
        Dim sProgID As String
        Dim s As Object()
        Dim t As Type
        Try
            addInInstance = addInInst
            m_blnWriteDiagnostics = True
            t = addInInst.GetType
            oApp = application
            t = addInInst.GetType
            ' Asking for both GetField and GetProperty means either a field or a property named
            ' ProgID satisfies the lookup. The argument array s is Nothing, so no arguments are
            ' passed.
            oProgID = t.InvokeMember("ProgID", System.Reflection.BindingFlags.Public Or System.Reflection.BindingFlags.Instance Or System.Reflection.BindingFlags.GetField Or System.Reflection.BindingFlags.GetProperty, Nothing, addInInst, s)
            sProgID = CStr(oProgID)
            ' Registering Me as the add-in's Object lets outside code fetch this instance through
            ' COMAddIns.Item(ProgID).Object and then call GetAddin.
            oApp.COMAddIns.Item(sProgID).Object = Me
            ' If any earlier step throws, the Catch logs the error and this call is skipped, so
            ' objOut stays uninitialised.
            objOut.InitHandler(application, sProgID)
        Catch ex As Exception
            Call DebugWriter("Error Connect_OnConnection", ex.ToString)
        End Try

    End Sub

    Public Function GetAddin() As SellaRaAddIn
        Try
            Debug.WriteLine("Get Add In")
            GetAddin = objOut
        Catch ex As Exception
            Call DebugWriter("Error Connect_GetAddin", ex.ToString)
            Exit Function
        End Try

    End Function
End Class
