' Stand-in for the phone, a device that cannot run here, written from what the PC's code reads and writes.
' It pairs with Albumbackup over TCP, answers the PC's registration, sends every file of a folder (whole, or in
' 3 MB parts above 3 MB), registers once more over UDP, and can fetch a file back from the PC's "file" folder.
' It listens on UDP 7072 for the PC's announcement. Run it in the phone's network namespace (stubs/netns.sh).
' Usage: mono phone.exe PC_IP PC_PORT PC_UDPPORT NAME PASSWORD FOLDER [PATH_TO_FETCH]
Imports System
Imports System.Collections.Generic
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading

Module Phone
    Const mdkey As String = "BackupAlbum"
    Const chunk As Integer = 3 * 1024 * 1024
    Dim pcIp, name, pass, wym, myIp As String
    Dim pcJswjPort, pcFilePort As Integer
    ReadOnly registered As New AutoResetEvent(False)
    ReadOnly fileDone As New AutoResetEvent(False)
    ReadOnly files As New Dictionary(Of String, String)

    Sub Main(ByVal args() As String)
        pcIp = args(0)
        name = args(3)
        pass = args(4)
        Dim folder As String = Path.GetFullPath(args(5))
        wym = Md5(name)
        Dim announce As New Thread(AddressOf ListenAnnouncement) With {.IsBackground = True}
        announce.Start()
        Dim msgListener As TcpListener = Listen(AddressOf OnPcMessage)
        Dim fileListener As TcpListener = Listen(AddressOf OnPcFileRequest)
        Dim registration As String = "," & name & ",0," & wym & "," & Port(msgListener) & ",0,0," & Port(fileListener)

        ' The PC checks the code against the address it sees, so the phone's own address goes in.
        Dim client As TcpClient = Connect(pcIp, CInt(args(1)), 300)
        myIp = CType(client.Client.LocalEndPoint, IPEndPoint).Address.ToString
        Send(client, Convert.ToBase64String(Encoding.UTF8.GetBytes("2," & Md5(pass & myIp & mdkey) & registration)))
        Console.WriteLine("registered with " & pcIp & " as " & name & " (" & wym & ")")
        If Not registered.WaitOne(20000) Then Throw New Exception("the PC did not answer the registration")

        For Each file As String In Directory.GetFiles(folder)
            SendFile(file, Path.GetFileName(folder))
        Next

        registered.Reset()
        Dim udp As New UdpClient()
        Dim data As Byte() = Encoding.ASCII.GetBytes(Convert.ToBase64String(Encoding.UTF8.GetBytes("2," & Md5(pass & myIp & mdkey) & registration)))
        udp.Send(data, data.Length, pcIp, CInt(args(2)))
        Console.WriteLine("registered over UDP")
        If Not registered.WaitOne(20000) Then Throw New Exception("the PC did not answer the UDP registration")

        If args.Length > 6 Then Fetch(args(6))
    End Sub

    ' Announces one file to the PC's jswj server and waits until the PC says it has it (5) or has merged it (4).
    Sub SendFile(ByVal file As String, ByVal ml As String)
        Dim size As Long = New FileInfo(file).Length
        files(Path.GetFileNameWithoutExtension(file)) = file
        files(Path.GetFileName(file)) = file
        Dim announcement As String
        If size <= chunk Then
            announcement = "1,0," & size & "," & size
        Else
            Dim count As Long = (size + chunk - 1) \ chunk
            announcement = count & ",1," & chunk & "," & (size - (count - 1) * chunk)
        End If
        Console.WriteLine("announcing " & Path.GetFileName(file) & " (" & size & " bytes)")
        Send(Connect(pcIp, pcJswjPort, 50), "1," & Convert.ToBase64String(Encoding.UTF8.GetBytes(Path.GetFileName(file))) & "," & announcement & "," & ml & "," & wym)
        If Not fileDone.WaitOne(120000) Then Throw New Exception("the PC did not take " & file)
    End Sub

    ' The PC's registration answer: "2,code,name,0,wym,Port,wddk,lx,wddk_cswj" in Base64.
    Sub OnPcMessage(ByVal message As String)
        Dim text As String = Encoding.UTF8.GetString(Convert.FromBase64String(message))
        Dim f() As String = text.Split(","c)
        If f(0) <> "2" OrElse f.Length <> 9 Then Return
        Console.WriteLine("PC " & f(2) & " answered, code " & If(f(1) = Md5(pass & pcIp & mdkey), "valid", "INVALID") & ", ports " & f(6) & " and " & f(8))
        pcJswjPort = CInt(f(6))
        pcFilePort = CInt(f(8))
        registered.Set()
    End Sub

    ' The PC's requests on the file port: "1,name,port" a whole file, "2,name/part_N.dat,port" a part (names in
    ' Base64), "5,…" a file it has, "4,…" a split file it has merged.
    Sub OnPcFileRequest(ByVal message As String)
        Dim f() As String = message.Split(","c)
        Console.WriteLine("PC asks: " & message)
        If f(0) = "5" OrElse f(0) = "4" Then
            fileDone.Set()
        ElseIf f(0) = "1" OrElse f(0) = "2" Then
            Dim wanted As String = Encoding.UTF8.GetString(Convert.FromBase64String(f(1)))
            Dim bytes As Byte() = File.ReadAllBytes(files(wanted.Split("/"c)(0)))
            If f(0) = "2" Then
                Dim part As Integer = CInt(wanted.Substring(wanted.LastIndexOf("_") + 1).Replace(".dat", ""))
                Dim length As Integer = Math.Min(chunk, bytes.Length - part * chunk)
                Dim piece(length - 1) As Byte
                Array.Copy(bytes, part * chunk, piece, 0, length)
                bytes = piece
            End If
            Dim client As TcpClient = Connect(pcIp, CInt(f(2)), 100)
            client.GetStream().Write(bytes, 0, bytes.Length)
            client.Close()
        End If
    End Sub

    ' Asks the PC's TasksClass_Server for a file under its "file" folder and saves it in ./fetched.
    Sub Fetch(ByVal path As String)
        Dim listener As New TcpListener(IPAddress.Any, 0)
        listener.Start()
        Send(Connect(pcIp, pcFilePort, 50), "1," & path & "," & Port(listener))
        Dim client As TcpClient = listener.AcceptTcpClient()
        Directory.CreateDirectory("fetched")
        Dim target As String = IO.Path.Combine("fetched", IO.Path.GetFileName(path))
        Using output As FileStream = File.Create(target)
            client.GetStream().CopyTo(output)
        End Using
        client.Close()
        Console.WriteLine("fetched " & path & " into " & target & " (" & New FileInfo(target).Length & " bytes)")
    End Sub

    Sub ListenAnnouncement()
        Try
            Dim udp As New UdpClient(7072)
            Dim from As New IPEndPoint(IPAddress.Any, 0)
            Do
                Dim data As Byte() = udp.Receive(from)
                Console.WriteLine("announcement from " & from.Address.ToString & ": " & Encoding.UTF8.GetString(data))
            Loop
        Catch ex As SocketException
            Console.WriteLine("not listening for announcements: " & ex.Message)
        End Try
    End Sub

    ' A listener on a free port; each connection's text goes to the handler once the PC closes it.
    Function Listen(ByVal handler As Action(Of String)) As TcpListener
        Dim listener As New TcpListener(IPAddress.Any, 0)
        listener.Start()
        Dim loopThread As New Thread(Sub()
                                         Do
                                             Dim client As TcpClient = listener.AcceptTcpClient()
                                             Dim text As String = New StreamReader(client.GetStream(), Encoding.UTF8).ReadToEnd()
                                             client.Close()
                                             Try
                                                 handler(text)
                                             Catch ex As Exception
                                                 Console.WriteLine("could not handle " & text & ": " & ex.Message)
                                             End Try
                                         Loop
                                     End Sub) With {.IsBackground = True}
        loopThread.Start()
        Return listener
    End Function

    Function Port(ByVal listener As TcpListener) As Integer
        Return CType(listener.LocalEndpoint, IPEndPoint).Port
    End Function

    ' The PC opens its listeners just after it asks, so a connection is tried again every 100 ms.
    Function Connect(ByVal host As String, ByVal p As Integer, ByVal tries As Integer) As TcpClient
        For i As Integer = 1 To tries
            Try
                Return New TcpClient(host, p)
            Catch ex As SocketException
                Thread.Sleep(100)
            End Try
        Next
        Throw New Exception("cannot reach " & host & ":" & p)
    End Function

    Sub Send(ByVal client As TcpClient, ByVal text As String)
        Dim data As Byte() = Encoding.UTF8.GetBytes(text)
        client.GetStream().Write(data, 0, data.Length)
        client.Close()
    End Sub

    ' As hf_class.GETMD5_utf8 on the PC: lowercase hex of the UTF-8 bytes' MD5.
    Function Md5(ByVal s As String) As String
        Dim hash As Byte() = System.Security.Cryptography.MD5.Create().ComputeHash(Encoding.UTF8.GetBytes(s))
        Return BitConverter.ToString(hash).Replace("-", "").ToLowerInvariant
    End Function
End Module
