''' <summary>
''' Single window that reads and flips the DisableProxySetup value under the current user's SellaRa
''' registry key.
''' </summary>
Public Class frmMain

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    ''' <summary>
    ''' End stops the whole process at once, without closing the form normally.
    ''' </summary>
    Private Sub cmdExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdExit.Click
        End
    End Sub

    Private Sub frmMain_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Only the exact string "True" counts as disabled. A missing value or a read error yields
        ' Nothing, which compares as an empty string, so auto setup shows as enabled.
        If getRegSetting("DisableProxySetup") <> "True" Then
            lblInfo.Text = "SellaRa is currently configured to automatically configure the proxy server each time it loads.  Click Disable below to disable this feature."
            cmdGo.Text = "Disable"
        Else
            lblInfo.Text = "SellaRa is not currently configured to automatically setup the proxy server each time it loads.  Click Enable below to enable this feature."
            cmdGo.Text = "Enable"
        End If
    End Sub

    ' Save the registry; True once the value is written.
    Public Function saveRegSetting(ByVal strSubKey As String, _
     ByVal strValue As Object) As Boolean
        ' Define variables.
        Dim objRegKey As Microsoft.Win32.RegistryKey
        Dim objSubKey As Microsoft.Win32.RegistryKey
        Try
            ' Open the Key from the Registry.
            objRegKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software", True)
            ' Add a new Subkey if it is not present.
            objSubKey = objRegKey.CreateSubKey("SellaRa")
            ' Write a new registry value.
            objSubKey.SetValue(strSubKey, strValue)
            Return True
        Catch ex As Exception
            ' Handle any error.
            MsgBox("Error: " & Err.Description)
        Finally
            If objSubKey IsNot Nothing Then objSubKey.Close()
            If objRegKey IsNot Nothing Then objRegKey.Close()
        End Try
    End Function

    ' Get the registry
    Public Function getRegSetting(ByVal strSubKey As String) As Object
        ' Define variables.
        Dim objSubKey As Microsoft.Win32.RegistryKey
        Dim objValue As Object

        Try
            ' Open the Key from the Registry.
            objSubKey = Microsoft.Win32.Registry.CurrentUser
            objSubKey = objSubKey.OpenSubKey("Software\SellaRa", True)
            ' If the key is not present, no value has been stored yet.
            If objSubKey Is Nothing Then Return Nothing
            ' If getValue returns nothing, the key value is not present.
            objValue = objSubKey.GetValue(strSubKey)
            objSubKey.Close()

            Return objValue

        Catch ex As Exception
            ' Handle any error.
            MsgBox("Error: " & Err.Description)
        End Try
    End Function

    Private Sub cmdGo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdGo.Click
        ' The caption set in frmMain_Load is the only record of the current state, so these
        ' strings must match the ones written there.
        If cmdGo.Text = "Enable" Then
            ' The button is disabled after one save, so the setting cannot be flipped back in this
            ' session.
            cmdGo.Enabled = False
            ' The label reports the change only once it is saved.
            If saveRegSetting("DisableProxySetup", "False") Then lblInfo.Text = "SellaRa Auto Proxy Setup has been enabled.  The next time you run SellaRa, all mail accounts will be setup to filter email through SellaRa."
        Else
            cmdGo.Enabled = False
            If saveRegSetting("DisableProxySetup", "True") Then lblInfo.Text = "SellaRa Auto Proxy Setup has been disabled.  SellaRa will not attempt to change mail server settings unless you re-enable Auto Proxy Setup by running this application again."
        End If
    End Sub
End Class
