''' <summary>
''' The small "working" window frmReport shows while it waits for the service.
''' </summary>
Public Class frmWorking

End Class
