Imports System.Net

''' <summary>
''' Talks to DVD Profiler's HTTPJolie plug-in at clsSettings.IpAddress and PortNum: an HTTP GET with
''' the command in the path and query, answered with text.
''' </summary>
Public Class clsJolie

    Private Shared Function Send(Command As String) As String
        Using wc As New WebClient
            Return wc.DownloadString(String.Format("http://{0}:{1}/{2}", clsSettings.IpAddress, clsSettings.PortNum, Command))
        End Using
    End Function

    ''' <summary>
    ''' The plug-in's version, or 0.0 when nothing answers.
    ''' </summary>
    Public Shared Function Ping() As Version
        Try
            Return New Version(Send("version"))
        Catch ex As Exception
            Return New Version(0, 0)
        End Try
    End Function

    ''' <summary>
    ''' Selects the profile in DVD Profiler; does nothing while HTTPJolie is not in use.
    ''' </summary>
    Public Shared Sub SelectProfile(PID As String)
        If Not clsSettings.UseHttpJolie Then Return
        Try
            Send("select?pid=" & Uri.EscapeDataString(PID))
        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub
End Class
