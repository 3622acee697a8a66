' Shows how many messages were reported as spam, and can save a choice to hide this message later.
' The caller must set intSpamReported before the form loads, because Load reads it once to build
' the label.
Option Strict On
Option Explicit On 
Partial Public Class frmSpamReported

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' Zero gives "0 message(s) reported."
    ''' </summary>
    Public intSpamReported As Integer

    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Try
            'Saves setting if checkbox is checked
            If chkDontShowReportMessage.Checked Then
                ' Saved only when the box is checked, so leaving it unchecked never clears an
                ' earlier choice.
                saveRegSetting("HideReportMessage", "True")
            End If
            Me.Close()
        Catch exp As Exception
            DebugWriter("Error frmSpamReported_cmdOK", exp.ToString)
        End Try
    End Sub

    Private Sub frmSpamReported_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            lblMessage.Text = intSpamReported.ToString & " message(s) reported."
        Catch exp As Exception
            DebugWriter("Error frmSpamReported_Load", exp.ToString)
        End Try
    End Sub
End Class
