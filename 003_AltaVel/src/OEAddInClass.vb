' Connects a native hook library to managed code. Enable hands the library two callbacks and a
' GCHandle to this instance, and the library passes that handle back on every call. EventHandler
' turns numeric action codes into MessageReceived events. NewMailHandler may rewrite incoming mail
' text before returning it to the hook. The handle fields must stay allocated from Enable until
' Disable, so that the native pointers stay valid.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices

Public Class OEAddInClass

    ''' <summary>
    ''' Codes 1 and 2 carry the clipboard text. Codes 3 to 5 carry an empty string. Code 6 comes
    ''' from NewMailHandler when spam is found.
    ''' </summary>
    Public Event MessageReceived(ByVal vsMessage As String, ByVal intActionID As Integer)

    ''' <summary>
    ''' These handles keep the delegates and this instance reachable while the native side holds
    ''' pointers to them.
    ''' </summary>
    Private mhDelegate As GCHandle
    Private mhDelegateNewMail As GCHandle
    Private mhInstance As GCHandle

    <DllImport("ExpressHook", EntryPoint:="EnableAddin", CharSet:=CharSet.Auto, SetLastError:=True)> _
    Private Overloads Shared Function EnableAddin(ByVal pEventHandler As HookCallBack, ByVal phInstance As IntPtr, ByVal pNewMail As NewMail) As Integer
    End Function

    <DllImport("ExpressHook", EntryPoint:="DisableAddin", CharSet:=CharSet.Auto, SetLastError:=True)> _
    Private Overloads Shared Function DisableAddin() As Integer
    End Function

    Private mpFunction As HookCallBack
    Private mpNewMail As NewMail


    Public Delegate Function NewMail(ByVal pInstance As IntPtr, ByVal strData As String) As String

    Public Sub Enable()

        Try

            mpFunction = AddressOf EventHandler
            mpNewMail = AddressOf NewMailHandler
            ' Without these handles the delegates could be collected while the library still calls
            ' them.
            mhDelegate = GCHandle.Alloc(mpFunction)
            mhDelegateNewMail = GCHandle.Alloc(mpNewMail)

            'you have to use GCHandle to allow call from unmanaged dll to a managed sub/function
            mhInstance = GCHandle.Alloc(Me)
            ' The instance handle goes over as an IntPtr and comes back as pInstance in both
            ' callbacks. The returned Integer is ignored.
            EnableAddin(mpFunction, GCHandle.op_Explicit(mhInstance), mpNewMail)

        Catch ex As Exception

            DebugWriter("Error OEAddInClass_Enable", ex.ToString)

        End Try
    End Sub

    Public Sub Disable()

        Try

            ' The hook is disabled before the handles are freed, so it stops calling in
            ' before the delegates and this instance can be collected.
            DisableAddin()
            ' If Enable never ran, Free throws on an unallocated handle. The catch logs it, and
            ' the frees after that one are skipped.
            mhDelegate.Free()
            mhDelegateNewMail.Free()
            mhInstance.Free()

        Catch ex As Exception

            DebugWriter("Error OEAddInClass_Disable", ex.ToString)

        End Try

    End Sub

    Public Sub FireEvent(ByVal vsMessage As String, ByVal intActionID As Integer)

        Try

            ' Handlers run synchronously on the calling thread. Any exception they throw is logged
            ' here instead of reaching the native caller.
            RaiseEvent MessageReceived(vsMessage, intActionID)

        Catch ex As Exception

            DebugWriter("Error OEAddInClass_FireEvent", ex.ToString)

        End Try

    End Sub

    Public Delegate Function HookCallBack(ByVal pInstance As IntPtr, ByVal intActionID As IntPtr) As Integer
    ''' <summary>
    ''' No value is assigned anywhere in this function, so it returns 0 on every path.
    ''' </summary>
    Public Shared Function EventHandler(ByVal pInstance As IntPtr, ByVal intActionID As IntPtr) As Integer

        Try

            Dim hInstance As GCHandle
            Dim objOEVB As OEAddInClass
            Dim oClipboard As System.Windows.Forms.IDataObject

            hInstance = GCHandle.op_Explicit(pInstance)
            objOEVB = hInstance.Target

            ' The code is compared as text, so an IntPtr of 2 becomes "2". Any code outside 1 to 5
            ' raises nothing.
            Select Case intActionID.ToString

                Case "1"


                    oClipboard = System.Windows.Forms.Clipboard.GetDataObject()
                    ' If the clipboard holds no string, GetData returns Nothing and ToString
                    ' throws. The outer catch then logs it.
                    Dim strMsgID As String = oClipboard.GetData("System.String", True).ToString()

                    objOEVB.FireEvent(strMsgID, 1)

                Case "2"

                    oClipboard = System.Windows.Forms.Clipboard.GetDataObject()
                    Dim strMsgID As String = oClipboard.GetData("System.String", True).ToString()

                    objOEVB.FireEvent(strMsgID, 2)

                Case "3"

                    objOEVB.FireEvent("", 3)

                Case "4"

                    objOEVB.FireEvent("", 4)

                Case "5"

                    objOEVB.FireEvent("", 5)


            End Select


        Catch ex As Exception

            DebugWriter("Error OEAddInClass_EventHandler", ex.ToString)

        End Try


    End Function

    Public Shared Function NewMailHandler(ByVal pInstance As IntPtr, ByVal strData As String) As String

        Try

            Dim hInstance As GCHandle
            Dim objOEVB As OEAddInClass
            hInstance = GCHandle.op_Explicit(pInstance)
            objOEVB = hInstance.Target
            Dim strNewMail As String
            Dim bolSpam As Boolean


            ' The shared list is reloaded when it is missing, when it has no tables, or when the
            ' stored update date differs from today's short date string.
            If IsNothing(mobjdstViolators) Then

                Dim objViolatorUpdator As New clsViolatorUpdator(Nothing)
                mobjdstViolators = objViolatorUpdator.getURIList()

            ElseIf mobjdstViolators.Tables.Count = 0 Then

                Dim objViolatorUpdator As New clsViolatorUpdator(Nothing)
                mobjdstViolators = objViolatorUpdator.getURIList()

            ElseIf getRegSetting("URIUpdateDate") <> Now.ToShortDateString Then

                Dim objViolatorUpdator As New clsViolatorUpdator(Nothing)
                mobjdstViolators = objViolatorUpdator.getURIList()

            End If

            ' Members with status 2 or 5 get their mail back unchanged.
            If getRegSetting("MemberStatusID") <> "2" And getRegSetting("MemberStatusID") <> "5" Then
                strNewMail = cleanseSingleItem(strData, bolSpam)
                ' Any setting other than exactly "False", including an empty value, lets event 6
                ' fire.
                If bolSpam And getRegSetting("AlertNewSpamFound") <> "False" Then
                    objOEVB.FireEvent("", 6)
                End If
                Return strNewMail
            Else
                Return strData
            End If

        Catch ex As Exception

            ' After an exception, the hook receives the message unchanged.
            DebugWriter("Error OEAddInClass_NewMailHandler", ex.ToString)
            Return strData

        End Try

    End Function

End Class
