Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading
Imports System.Web.UI.WebControls

''' <summary>
''' Listens on one TCP port for short text requests from a peer. For each valid request it either
''' deletes a finished folder under temp or starts a thread that streams a file back to the
''' requesting address. Progress goes out through GlobalVariableChanged_Server: "1" after a send
''' request, "0" when a task finishes, and "-1" when a send fails.
''' </summary>
Public Class TasksClass_Server
    Private Const sUserAgent As String = "Mozilla/4.0 (compatible; MSIE 7.0; Windows NT 5.2; .NET CLR 1.1.4322; .NET CLR 2.0.50727)"
    Private Const sContentType As String = "application/x-www-form-urlencoded"
    Private Const sRequestEncoding As String = "gb2312"
    Private Const sResponseEncoding As String = "gb2312"


    Public filePath As String
    Public serverPort_wj As Integer
    Public port As Integer
    Public wjmc As String
    Public lx As String
    Public sl As String
    Public ml As String
    ''' <summary>
    ''' This is the loop condition of Server. TimerCallback clears it.
    ''' </summary>
    Public StopThread As Boolean = True
    Public ipbs As String

    Public Event GlobalVariableChanged_Server(ByVal newValue As String)
    Dim date1 As Date = Now()


    Private timer As System.Threading.Timer
    Private intervalMilliseconds As Integer = 60000 ' 间隔时间（毫秒）
    Dim listener As TcpListener
    Dim client As TcpClient
    ''' <summary>
    ''' Blocks the calling thread. It binds the port on every interface, then handles one connection
    ''' at a time until StopThread is False or AcceptTcpClient throws, for example after
    ''' TimerCallback calls listener.Stop.
    ''' </summary>
    Public Sub Server()
        listener = New TcpListener(IPAddress.Any, Me.port)
        Try
            ' If the port is already bound, Start throws and the method returns without entering
            ' the loop.
            listener.Start()
        Catch ex As Exception
            clsDb.log_sc(Me.port & "接受文件端口重新启动失败，可能" & Me.port & "继续在运行.")
            Exit Sub
        End Try
        While StopThread
            clsDb.log_sc("发送文件消息接口开始接受消息" & Me.port)
            Try
                client = listener.AcceptTcpClient()
            Catch ex As Exception
                clsDb.log_sc("TasksClass_Server检查IP已被删除，退出" + ipbs + ":" & Me.port)
                Exit While
            End Try
            client.SendTimeout = 5000
            clsDb.log_sc("发送文件消息接口已连接到客户端.")
            Dim remoteEndPoint As IPEndPoint = client.Client.RemoteEndPoint
            Dim clientIPAddress As IPAddress = remoteEndPoint.Address
            Dim clientIPString As String = clientIPAddress.ToString()
            clsDb.log_sc("a连接来自IP: " & clientIPString)

            ' IndexOf matches any address text that contains 127.0.0.1. Such connections are
            ' closed without being read.
            If clientIPString.IndexOf("127.0.0.1") > -1 Then
                clsDb.log_sc("A.由于是本地127.0.0.1，执行退出此次循环")
                client.Close()

            Else

                Dim stream As NetworkStream = client.GetStream()
                ' An upper bound of 51200 gives 51201 bytes per read.
                Dim buffer As Byte() = New Byte(51200) {}
                Dim bytesRead As Integer
                Dim receivedMessage As String = ""
                Try
                    ' Reads until the peer closes its side, so a request is the whole stream
                    ' rather than one packet.
                    Do
                        bytesRead = stream.Read(buffer, 0, buffer.Length)
                        If bytesRead = 0 Then
                            clsDb.log_sc("传输文件消息客户端已关闭连接.退出关闭端口" & Me.port)
                            Exit Do
                        End If
                        receivedMessage += Encoding.UTF8.GetString(buffer, 0, bytesRead)
                    Loop
                Catch ex As Exception
                    ' A failed read discards everything received, so a broken connection triggers
                    ' no action.
                    receivedMessage = ""
                    clsDb.log_sc("强行关闭连接报错")
                End Try
                stream.Close()
                client.Close()

                If Not String.IsNullOrEmpty(receivedMessage) Then
                    ' Handles a request "4,<name>". It reports a finished task with "0", then
                    ' deletes temp\<name> after removing every "del" from the name. For example,
                    ' "4,del001" deletes temp\001 with all its contents.
                    If Mid(receivedMessage, 1, 2) = "4," Then
                        RaiseEvent GlobalVariableChanged_Server("0")    '完成任务，有一个文件夹完成后就发一次而消息，因为文件夹是一个单独的任务是通过任务队列识别的
                        Dim delml As String = IO.Path.Combine("temp", Split(receivedMessage, ",")(1).Replace("del", ""))
                        ' IsUnderFolder keeps the deletion inside temp. A name such as ..\x
                        ' resolves outside temp and is skipped.
                        If IsUnderFolder("temp" & IO.Path.DirectorySeparatorChar, delml) AndAlso IO.Directory.Exists(delml) Then
                            IO.Directory.Delete(delml, True)    '删除整个目录
                        End If
                    End If

                    ' Handles requests "1,<path>,<port>" and "2,<path>,<port>". Every "/" in the
                    ' path becomes the platform separator. Type 2 resolves under temp\, type 1
                    ' under file\, and the file goes to the requesting IP on <port>.
                    If Mid(receivedMessage, 1, 2) = "2," Or Mid(receivedMessage, 1, 2) = "1," Then
                        Dim receivedMessage_array As String() = Split(receivedMessage, ",")
                        receivedMessage_array(1) = receivedMessage_array(1).Replace("/", IO.Path.DirectorySeparatorChar)

                        serverPort_wj = receivedMessage_array(2)
                        Dim wjml As String
                        Dim jcml As String
                        If receivedMessage_array(0) = "2" Then
                            jcml = "temp" & IO.Path.DirectorySeparatorChar
                        Else
                            jcml = "file" & IO.Path.DirectorySeparatorChar
                        End If
                        wjml = jcml + receivedMessage_array(1)  '文件名(目录)路径


                        ' Only a path that has an extension and resolves inside its base folder is
                        ' sent. For example, "2,a/b.jpg,9000" sends temp\a\b.jpg to port 9000 of
                        ' the client, while a bare folder name is only logged.
                        If IO.Path.HasExtension(receivedMessage_array(1)) AndAlso IsUnderFolder(jcml, wjml) Then
                            clsDb.log_sc("开发传送多个分割文件.")
                            ' Sending runs on its own thread so the loop can accept the next
                            ' request. workwjmc carries the four values because Thread.Start
                            ' passes a single object.
                            Dim thread2 As New Thread(AddressOf fswj)
                            Dim wjmcs As New workwjmc(wjml, receivedMessage_array(0), clientIPString, serverPort_wj)
                            thread2.Start(wjmcs)  '开始发送文件
                        Else
                            clsDb.log_sc("这不是一个文件路径.wjmc=" + wjml + " s(1)=" + receivedMessage_array(1))

                        End If
                        ' Raised for every type 1 or type 2 request, whether or not a send was
                        ' started.
                        RaiseEvent GlobalVariableChanged_Server("1")
                    End If
                End If
            End If

        End While
        listener.Stop()
    End Sub

    ''' <summary>
    ''' Resolves both paths against the current directory and compares them as text, ignoring case.
    ''' The separator appended to the base stops temp2\x from counting as under temp. Any exception
    ''' from GetFullPath, such as one caused by invalid characters, returns False.
    ''' </summary>
    Private Shared Function IsUnderFolder(ByVal baseFolder As String, ByVal candidate As String) As Boolean
        Try
            Dim baseFull As String = Path.GetFullPath(baseFolder)
            If Not baseFull.EndsWith(Path.DirectorySeparatorChar.ToString()) Then
                baseFull += Path.DirectorySeparatorChar
            End If
            Dim candidateFull As String = Path.GetFullPath(candidate)
            Return candidateFull.StartsWith(baseFull, StringComparison.OrdinalIgnoreCase)
        Catch ex As Exception
            Return False
        End Try
    End Function

    Private Sub StartTimer()
        ' The first callback runs at once, then again every intervalMilliseconds (60 s).
        timer = New System.Threading.Timer(AddressOf TimerCallback, Nothing, 0, intervalMilliseconds)
    End Sub

    Public Sub StopTimer()
        If timer IsNot Nothing Then
            timer.Dispose()
            timer = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Runs once GlobalVariables.getwym no longer returns a value for ipbs. It clears StopThread,
    ''' stops the timer, removes the address and stops the listener, so the blocked AcceptTcpClient
    ''' in Server throws and the loop exits.
    ''' </summary>
    Private Sub TimerCallback(ByVal state As Object)
        clsDb.log_sc("3.定时器触发：" & DateTime.Now)
        If GlobalVariables.getwym(ipbs) = "" Then
            clsDb.log_sc("4.定时器触发，关闭")
            StopThread = False
            StopTimer()
            GlobalVariables.RemoveIp(ipbs)
            listener.Stop()
            Exit Sub
        End If
    End Sub


    Private Sub gxbar(ByVal directoryPath As String)
        Dim directoryInfo As DirectoryInfo = New DirectoryInfo(Path.GetDirectoryName(directoryPath))
        Dim fileName As String = Path.GetFileName(directoryPath)
        If directoryInfo.Exists Then
            Dim files As FileInfo() = directoryInfo.GetFiles().OrderBy(Function(f) f.CreationTime).ToArray()
            For Each file As FileInfo In files
                If fileName = file.FullName Then
                    Exit For
                End If
                RaiseEvent GlobalVariableChanged_Server("1")
            Next
        End If
        Console.ReadLine()


    End Sub

    ''' <summary>
    ''' Thread body. It connects to the requester's IP and port, copies the file in 8193-byte
    ''' chunks, then closes. A connect failure raises "-1" and returns. A read or write failure also
    ''' raises "-1" but still closes, and for type "1" still raises "0".
    ''' </summary>
    Private Sub fswj(obj) ' 发送文件
        Dim filePath As String = CType(obj, workwjmc).wjmc
        Dim lx As String = CType(obj, workwjmc).lx
        Dim client As New TcpClient()
        client.SendTimeout = 5000
        Try
            client.Connect(CType(obj, workwjmc).ip, CType(obj, workwjmc).port)
        Catch ex As Exception
            client.Close()
            RaiseEvent GlobalVariableChanged_Server("-1")
            Exit Sub
        End Try

        Dim stream As NetworkStream = client.GetStream()

        Try
            Using fileStream As FileStream = File.OpenRead(filePath)
                Dim buffer As Byte() = New Byte(8192) {}
                Dim bytesRead As Integer
                Do
                    bytesRead = fileStream.Read(buffer, 0, buffer.Length)
                    If bytesRead > 0 Then
                        stream.Write(buffer, 0, bytesRead)
                    End If
                Loop While bytesRead > 0
            End Using
        Catch ex As Exception
            RaiseEvent GlobalVariableChanged_Server("-1")

        End Try

        stream.Close()
        client.Close()

        ' lx holds the request type text. Type "2" requests raise no "0" here; in Server that
        ' event comes from the "4," request instead.
        If lx = 1 Then
            RaiseEvent GlobalVariableChanged_Server("0")
        End If

    End Sub
End Class


''' <summary>
''' Argument bundle for fswj: the file path, request type, destination IP and port.
''' </summary>
Class workwjmc
    Public wjmc As String
    Public lx As String
    Public ip As String
    Public port As Integer

    Public Sub New(ByVal wjmc As String, ByVal lx As String, ByVal ip As String, ByVal port As Integer)
        Me.wjmc = wjmc
        Me.lx = lx
        Me.ip = ip
        Me.port = port
    End Sub
End Class
