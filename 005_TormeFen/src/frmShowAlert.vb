Option Strict On
Option Explicit On 
Imports CDI.AlertPOP
Partial Public Class frmShowAlert

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Private Sub frmShowAlert_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Focus()

        Dim asm As Reflection.Assembly = Reflection.Assembly.GetExecutingAssembly()
        ' A name mismatch returns Nothing and FromStream then throws.
        Dim myStream As IO.Stream = asm.GetManifestResourceStream("TormeFen.popup.jpg")
        ' GDI+ needs this stream open while the image is in use.
        Dim myImage As Image = System.Drawing.Image.FromStream(myStream)

        objAlert.MsgFont = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        objAlert.MsgImage = myImage
        objAlert.Show()
    End Sub

    Private Sub Timer1_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer1.Tick


    End Sub

    ''' <summary>
    ''' Closing the alert also closes this minimized host form, and releases the alert's image.
    ''' </summary>
    Private Sub objAlert_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles objAlert.Closed
        objAlert.MsgImage.Dispose()
        objAlert = Nothing
        Me.Close()
    End Sub
End Class
