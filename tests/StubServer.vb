Imports System.IO
Imports System.Net

''' <summary>
''' Starts the stand-in once for the whole run, with a fresh data folder, and routes the web sites
''' that the code names by fixed address through it, as a proxy.
''' </summary>
Public Module StubServer
    Public ReadOnly Port As Integer = 18089
    Public ReadOnly Folder As String = Start()

    Private Function Start() As String
        Dim dataFolder As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Directory.CreateDirectory(dataFolder)
        ProfilerStub.ProfilerStub.Start(Port, dataFolder)
        WebRequest.DefaultWebProxy = New WebProxy("http://127.0.0.1:" & Port, True)
        Return dataFolder
    End Function
End Module
