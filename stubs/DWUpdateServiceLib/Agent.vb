' Stand-in for the online update agent (DWUpdateServiceLib.Agent), a COM service that asks the
' vendor's update server for a newer build. There is no update server here: the agent answers
' that no update is available, writing that answer as one line to standard error.
Imports System

Public Enum RunType
    RunOnline = 0
End Enum

Public Class Agent

    ''' <summary>Checks for an update of the application; answers False: no update is available.</summary>
    Public Function AppUpdate(ByVal AppID As String, ByVal Mode As RunType) As Boolean
        Console.Error.WriteLine("DWUpdateServiceLib.Agent: " & AppID & " (" & Mode.ToString() & "): no update available")
        Return False
    End Function

End Class
