' Stand-in, not the real thing: plays DVD Profiler with its HTTPJolie plug-in, and the two web sites
' that the programs name by fixed address (the contribution-notes page and the update list), on
' 127.0.0.1. Start it with a port and a folder; reach the web sites through it as an HTTP proxy.
'   GET /version                        -> this stand-in's version
'   GET /select?pid=PID                 -> PID becomes the selected profile and is printed
'   GET .../Forums.aspx?...&ProfileUPC=ID -> the folder's ID.html, or the page of a profile with no notes
'   GET .../Versions.txt                -> the folder's Versions.txt
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading

Public Module ProfilerStub
    Public Const Version As String = "1.0"
    Public SelectedPID As String

    Sub Main(args As String())
        Start(CInt(args(0)), args(1))
        Console.WriteLine("Listening on 127.0.0.1:{0}", args(0))
        Thread.Sleep(Timeout.Infinite)
    End Sub

    ''' <summary>
    ''' Answers requests on a background thread until the process ends.
    ''' </summary>
    Public Sub Start(Port As Integer, Folder As String)
        Dim listener As New TcpListener(IPAddress.Loopback, Port)
        listener.Start()
        Dim worker As New Thread(Sub()
                                     Do
                                         Using client As TcpClient = listener.AcceptTcpClient()
                                             Answer(client.GetStream(), Folder)
                                         End Using
                                     Loop
                                 End Sub)
        worker.IsBackground = True
        worker.Start()
    End Sub

    Private Sub Answer(Stream As NetworkStream, Folder As String)
        Dim reader As New StreamReader(Stream)
        ' A proxied request names the whole address, a direct one only the path.
        Dim url As New Uri(New Uri("http://127.0.0.1/"), reader.ReadLine().Split(" "c)(1))
        Do While reader.ReadLine() <> String.Empty
        Loop

        Dim status As String = "200 OK"
        Dim body As String = String.Empty
        Select Case url.AbsolutePath
            Case "/version"
                body = Version
            Case "/select"
                SelectedPID = QueryValue(url, "pid")
                Console.WriteLine("Selected profile {0}", SelectedPID)
                body = "OK"
            Case "/Forums.aspx"
                Dim notes As String = Path.Combine(Folder, QueryValue(url, "ProfileUPC") & ".html")
                body = If(File.Exists(notes), File.ReadAllText(notes), "<html><body>No comments have been submitted for this profile.</body></html>")
            Case "/Versions.txt"
                body = File.ReadAllText(Path.Combine(Folder, "Versions.txt"))
            Case Else
                status = "404 Not Found"
        End Select

        Dim data As Byte() = Encoding.UTF8.GetBytes(body)
        Dim head As Byte() = Encoding.ASCII.GetBytes(String.Format("HTTP/1.1 {0}{1}Content-Type: text/plain; charset=utf-8{1}Content-Length: {2}{1}Connection: close{1}{1}", status, vbCrLf, data.Length))
        Stream.Write(head, 0, head.Length)
        Stream.Write(data, 0, data.Length)
    End Sub

    Private Function QueryValue(Url As Uri, Name As String) As String
        For Each pair In Url.Query.TrimStart("?"c).Split("&"c)
            Dim parts As String() = pair.Split("="c)
            If parts(0) = Name AndAlso parts.Length = 2 Then Return Uri.UnescapeDataString(parts(1))
        Next
        Return String.Empty
    End Function
End Module
