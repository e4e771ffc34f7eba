Imports System.Net.Sockets
Imports System.Threading

''' <summary>
''' The PC's servers on this machine's loopback. The "phones" send from 127.0.0.2 and 127.0.0.3, because the
''' servers ignore 127.0.0.1; a connection from 127.0.0.1 after StopThread ends a server.
''' </summary>
Public Class ServerTests
    ' Connects from the address given, sends the text and closes, as a phone does; retried until the server listens.
    Private Sub Send(ByVal from As String, ByVal port As Integer, ByVal text As String)
        ' The loop makes up to 50 tries 100 ms apart, about 5 s. If every try fails it returns
        ' without sending, and the following wait then fails.
        For i As Integer = 1 To 50
            Try
                ' Binding the local end to the given address on port 0 makes the server see the
                ' connection as coming from that address.
                Using client As New TcpClient(New IPEndPoint(IPAddress.Parse(from), 0))
                    client.Connect(IPAddress.Loopback, port)
                    Dim data As Byte() = Encoding.UTF8.GetBytes(text)
                    client.GetStream().Write(data, 0, data.Length)
                End Using
                Return
            Catch ex As SocketException
                Thread.Sleep(100)
            End Try
        Next
    End Sub

    ' What a phone's listener receives on one connection within 10 s; "" when none comes.
    Private Function Receive(ByVal phone As TcpListener) As String
        ' The timeout is 10,000,000 µs, which is 10 s. A readable listening socket has a pending
        ' connection, and ReadToEnd runs until the server closes it.
        If Not phone.Server.Poll(10000000, SelectMode.SelectRead) Then Return ""
        Using client As TcpClient = phone.AcceptTcpClient()
            Return New StreamReader(client.GetStream()).ReadToEnd()
        End Using
    End Function

    Private Function WaitUntil(ByVal condition As Func(Of Boolean)) As Boolean
        ' The condition is checked up to 100 times, 100 ms apart, for about 10 s in all.
        For i As Integer = 1 To 100
            If condition() Then Return True
            Thread.Sleep(100)
        Next
        Return False
    End Function

    <Fact>
    Public Sub OfferServer_GoesOnAfterABadName_ASplitFileOver2GB_AndAPushThatIsNotJson()
        FreshDatabase()
        loadxt()
        ' The host list gets the sending address and the code w1 before any message arrives.
        GlobalVariables.AddOrUpdateHost_gb("Pixel", "127.0.0.2", 0, "w1", "")
        Dim server As New jswj_TasksClass_Server With {.serverPort = FreePort()}
        Dim connections As Integer = 0
        AddHandler server.GlobalVariableChanged_Server, Sub(v As String, sl As Integer, wjmc As String)
                                                            ' Interlocked is needed because the server raises
                                                            ' the event on its own thread.
                                                            If v = "2" Then Interlocked.Increment(connections)
                                                        End Sub
        Call New Thread(AddressOf server.Server) With {.IsBackground = True}.Start()
        Try
            ' Four connections are sent, and each must raise one "2" event before the count
            ' reaches four.
            Send("127.0.0.2", server.serverPort, "1,not base64!,1,0,5,5,Camera,w1")
            Send("127.0.0.2", server.serverPort, "1," & Convert.ToBase64String(Encoding.UTF8.GetBytes("VID_0001.mp4")) & ",1000,1,3145728,1000,Camera,w1")
            Send("127.0.0.2", server.serverPort, "4," & Convert.ToBase64String(Encoding.UTF8.GetBytes("not json")))
            Send("127.0.0.2", server.serverPort, "9,-1")

            Assert.True(WaitUntil(Function() connections = 4), "connections handled: " & connections)
            ' The extra half second lets any late handling change crsj before it is checked.
            Thread.Sleep(500)
            Assert.Equal(0, GlobalPort.crsj)
        Finally
            server.StopThread = False
            server.StopTimer()
            Send("127.0.0.1", server.serverPort, "")
        End Try
    End Sub

    <Fact>
    Public Sub FileServer_SendsEachFileToThePhoneThatAsked_AndReportsAPhoneItCannotReach()
        Dim cwd As String = Environment.CurrentDirectory
        ' The server looks for the "file" folder relative to the current directory. The directory
        ' is process-wide, so it is restored in Finally.
        Environment.CurrentDirectory = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "files-" & Guid.NewGuid.ToString("N"))).FullName
        Dim server As New TasksClass_Server With {.port = FreePort()}
        Dim said As New Concurrent.ConcurrentQueue(Of String)
        AddHandler server.GlobalVariableChanged_Server, Sub(v As String) said.Enqueue(v)
        Call New Thread(AddressOf server.Server) With {.IsBackground = True}.Start()
        ' The two phones listen on different loopback addresses on system-chosen ports. Each
        ' request names its own port, and each phone must receive only its own file.
        Dim phoneA As New TcpListener(IPAddress.Parse("127.0.0.2"), 0)
        Dim phoneB As New TcpListener(IPAddress.Parse("127.0.0.3"), 0)
        Try
            Directory.CreateDirectory(Path.Combine("file", "Pixel"))
            File.WriteAllText(Path.Combine("file", "Pixel", "a.jpg"), "picture a")
            File.WriteAllText(Path.Combine("file", "Pixel", "b.jpg"), "picture b")
            phoneA.Start()
            phoneB.Start()
            Send("127.0.0.2", server.port, "1,Pixel/a.jpg," & CType(phoneA.LocalEndpoint, IPEndPoint).Port)
            Send("127.0.0.3", server.port, "1,Pixel/b.jpg," & CType(phoneB.LocalEndpoint, IPEndPoint).Port)
            Assert.Equal("picture a", Receive(phoneA))
            Assert.Equal("picture b", Receive(phoneB))

            ' The port was freed by FreePort, so nothing listens there. The server is expected to
            ' raise "-1" when it cannot reach the phone.
            Send("127.0.0.2", server.port, "1,Pixel/a.jpg," & FreePort())
            Assert.True(WaitUntil(Function() said.Contains("-1")), "events: " & String.Join(" ", said))
        Finally
            phoneA.Stop()
            phoneB.Stop()
            server.StopThread = False
            Send("127.0.0.1", server.port, "")
            Environment.CurrentDirectory = cwd
        End Try
    End Sub

    <Fact>
    Public Sub Announcement_HashesThePasswordWithEachPacketsOwnAddress()
        ' Port 7072 is the phone's fixed port here. The 5 s receive timeout turns a missing packet
        ' into a failure instead of a hang.
        Using phone As New UdpClient(New IPEndPoint(IPAddress.Loopback, 7072))
            phone.Client.ReceiveTimeout = 5000
            Dim gb As New udpserver_TasksClass With {.message = "secret", .userwym = "pc1"}
            ' gb sends one packet an address through fs, to the broadcast address, which here is this machine's.
            Dim fs As Reflection.MethodInfo = GetType(udpserver_TasksClass).GetMethod("fs", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
            Dim from As New IPEndPoint(IPAddress.Any, 0)
            For Each ip As String In {"10.77.0.1", "10.77.1.1"}
                ' fs is not public, so it is called through reflection with loopback as the target
                ' and each address in turn. The prefix is then rebuilt with sjjc_md5 from "secret"
                ' and that same address.
                fs.Invoke(gb, {IPAddress.Loopback, ip})
                Assert.StartsWith(hf_class.sjjc_md5("secret", ip) & "," & Environment.MachineName & ",0,pc1", Encoding.UTF8.GetString(phone.Receive(from)))
            Next
        End Using
    End Sub
End Class
