''' <summary>
''' Small modal dialog for entering or editing one email address. The caller sets strEmail before
''' ShowDialog, Load copies it into the text box, and OK copies the edited text back before closing.
''' Cancel closes without touching strEmail, so the caller sees the value it passed in.
''' </summary>
Public Class frmAddEditWhitelist

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    ''' <summary>
    ''' Serves as both the input and the result of the dialog; it stays Nothing unless the caller
    ''' sets it or OK is pressed.
    ''' </summary>
    Public strEmail As String

    Private Sub frmAddEditWhitelist_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Me.txtEmail.Text = Me.strEmail
        Catch ex As Exception
            DebugWriter("Error frmAddEditWhiteList_Load", ex.ToString())
        End Try

    End Sub

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Try
            Me.strEmail = Me.txtEmail.Text
            Me.Close()
        Catch ex As Exception
            DebugWriter("Error frmAddEditWhiteList_cmdOK", ex.ToString())
        End Try

    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Try
            Me.Close()
        Catch ex As Exception
            DebugWriter("Error frmAddEditWhiteList_cmdCancel", ex.ToString())
        End Try

    End Sub
End Class
