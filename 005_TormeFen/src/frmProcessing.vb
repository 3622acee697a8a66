Public Class frmProcessing

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    Public objThread As System.Threading.Thread

    ''' <summary>
    ''' Abort ends the scan thread with a ThreadAbortException; if objThread was never set, the
    ''' swallowed error still lets the form close.
    ''' </summary>
    Private Sub cmdClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdClose.Click
        Try
            Try
                objThread.Abort()
                objThread = Nothing
            Catch
            End Try

            Me.Close()
        Catch ex As Exception
            Try
                objThread.Abort()
                objThread = Nothing
                DebugWriter("Error frmProcessing_cmdClose", ex.ToString)
            Catch
            End Try
        End Try
    End Sub
End Class
