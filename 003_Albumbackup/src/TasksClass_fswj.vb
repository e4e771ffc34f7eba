Imports System.IO
Imports System.IO.Ports
Imports System.Net.Sockets
Imports System.Text
Imports System.Web.UI.WebControls


''' <summary>
''' Sending side of the peer protocol. It opens a new TCP connection for each transfer or message
''' and closes it once the bytes are written. Results are reported through GlobalVariableChanged or
''' through the form passed in.
''' </summary>
Public Class TasksClass_fswj
    Private Const sUserAgent As String = "Mozilla/4.0 (compatible; MSIE 7.0; Windows NT 5.2; .NET CLR 1.1.4322; .NET CLR 2.0.50727)"
    Private Const sContentType As String = "application/x-www-form-urlencoded"
    Private Const sRequestEncoding As String = "gb2312"
    Private Const sResponseEncoding As String = "gb2312"


    Public filePath As String
    Public serverIP As String
    Public serverPort_wj As Integer
    Public serverPort As Integer
    Public wjmc As String
    Public ml As String
    Public lx As String
    Public sl As String

    Public size As String
    Public size2 As String
    Private Form_new As Form1

    Public Event GlobalVariableChanged(ByVal newValue As String)


    ''' <summary>
    ''' The form is only stored. fsxx takes its own Form1 argument instead.
    ''' </summary>
    Public Sub New(Optional ByVal Form_new As Form1 = Nothing)
        Me.Form_new = Form_new
    End Sub


    ''' <summary>
    ''' Connects to serverIP:serverPort_wj and streams filePath in 8193-byte chunks. It raises "0"
    ''' both on connect failure and after a completed send. If opening or reading the file throws,
    ''' the connection is still closed by the Finally, the exception propagates and no event is
    ''' raised.
    ''' </summary>
    Public Sub fswj()
        Dim client As New TcpClient()
        Try
            client.Connect(serverIP, serverPort_wj)
        Catch ex As Exception
            client.Close()
            RaiseEvent GlobalVariableChanged("0")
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
        Finally
            stream.Close()
            client.Close()
        End Try
        RaiseEvent GlobalVariableChanged("0")
    End Sub

    ''' <summary>
    ''' Sends one comma-joined announcement to serverIP:serverPort. A comma inside any field shifts
    ''' every later field for a receiver that splits on commas.
    ''' </summary>
    Public Sub fswj_xx()
        Dim client As New TcpClient()
        client.SendTimeout = 5000
        Try
            clsDb.log_sc("开始传送单个文件名 " + wjmc + " serverIP:" + serverIP + "  serverPort" & serverPort)
            client.Connect(serverIP, serverPort)
        Catch ex As Exception
            client.Close()
            clsDb.log_sc("开始传送单个文件名发生错误" + ex.Message)
            ' A failed connect removes the peer from GlobalVariables and raises "-1". A successful
            ' send raises no event.
            GlobalVariables.RemoveIp(serverIP)
            clsDb.log_sc("fswj_xx IP消息发送失败fsxx,所以删除IP" + serverIP)
            RaiseEvent GlobalVariableChanged("-1")
            Exit Sub
        End Try

        Dim stream As NetworkStream = client.GetStream()

        ' For example, wjmc "a/b.jpg", sl "3", lx "1", size "10", size2 "20" produce
        ' "1,a/b.jpg,3,1,10,20".
        Dim message As String = "1," + wjmc + "," + sl + "," + lx + "," + size + "," + size2
        Dim bytes As Byte() = Encoding.UTF8.GetBytes(message)
        Try
            stream.Write(bytes, 0, bytes.Length)
            clsDb.log_sc("开始传送单个文件名 发送消息" + message)
        Finally
            stream.Close()
            client.Close()
        End Try
        clsDb.log_sc("开始传送单个文件,发送消息结束")
    End Sub

    ''' <summary>
    ''' Sends this machine's registration to the peer known by wym. The address comes from
    ''' GlobalVariables and the port from Globalsblist. The connection result is shown on the form
    ''' through the task_a1 or task_a2 text.
    ''' </summary>
    Public Shared Sub fsxx(ByVal wym As String, ByVal lx As String, ByVal Form_new As Form1)
        '更新用户列表
        Dim ip As String = GlobalVariables.getip(wym)
        Dim port As String = Globalsblist.getport(wym)

        Dim message As String
        Dim jmmc As String

        Dim client As New TcpClient()

        client.SendTimeout = 5000

        Try
            client.Connect(ip, port)
            Form_new.message(String.Format(Global_language.language.GetString("task_a1"), Globalsblist.getname(wym)), 0)

        Catch ex As Exception
            client.Close()
            clsDb.log_sc("fsxx_IP消息发送失败fsxx,所以删除IP" + ip)

            Form_new.message(String.Format(Global_language.language.GetString("task_a2"), Globalsblist.getname(wym), Globalsblist.getname(wym)), 1)
            Exit Sub
        End Try
        Dim wddk As String = GlobalVariables.getwddk(wym)
        Dim wddk_cswj As String = GlobalVariables.getwddk_cswj(wym)
        Dim stream As NetworkStream = client.GetStream()

        Dim ipwd As String = ""
        ' Picks the first of wdip, wdip1 and wdip2 that hf_class.AreFirstThreeOctetsEqual accepts
        ' against the peer address. If none matches, the connection is closed without sending
        ' anything.
        If hf_class.AreFirstThreeOctetsEqual(ip, GlobalPort.wdip) Then
            ipwd = GlobalPort.wdip
            Console.WriteLine("IP 地址的前三部分相同")
        End If
        If String.IsNullOrEmpty(ipwd) Then
            If hf_class.AreFirstThreeOctetsEqual(ip, GlobalPort.wdip1) Then
                ipwd = GlobalPort.wdip1
                Console.WriteLine("IP 地址的前三部分相同")
            End If
        End If

        If String.IsNullOrEmpty(ipwd) Then
            If hf_class.AreFirstThreeOctetsEqual(ip, GlobalPort.wdip2) Then
                ipwd = GlobalPort.wdip2
                Console.WriteLine("IP 地址的前三部分相同")
            End If
        End If

        If String.IsNullOrEmpty(ipwd) Then
            stream.Close()
            client.Close()
            Exit Sub
        End If


        ' The check value hashes the shared pass together with the chosen local address. A
        ' receiver that hashes pass with the sender address it observes gets the same value only
        ' when the two addresses are equal.
        jmmc = hf_class.sjjc_md5(GlobalPort.pass + ipwd)
        ' The message has nine fields: type 2, hash, name, 0, sbwym, own port, wddk, lx,
        ' wddk_cswj. This matches the nine-field layout that udp_TasksClass.js checks, with the
        ' hash at index 1 and sbwym at index 4.
        message = "2," + jmmc + "," + GlobalPort.name + ",0,"  '传自己的网络识别码出去
        message = message + GlobalPort.sbwym + "," & GlobalPort.Port & "," + wddk + "," + lx + "," + wddk_cswj
        ' The hash is masked before logging.
        clsDb.log_sc("1发送注册消息" + message.Replace(jmmc, "***") + " " + ip)
        ' The text is Base64-encoded, so the bytes written are plain ASCII characters.
        message = System.Convert.ToBase64String(System.Text.Encoding.UTF8.GetBytes(message))
        clsDb.log_sc("发送注册消息MD5 GlobalPort.wdip " + ipwd)

        clsDb.log_sc("发送注册消息 " + ip)

        Dim bytes As Byte() = Encoding.UTF8.GetBytes(message)
        stream.Write(bytes, 0, bytes.Length)
        stream.Close()
        client.Close()
    End Sub


    ''' <summary>
    ''' The port comes from GlobalVariables.getdfdk. A value of 0 means no port is known, and the
    ''' method returns without connecting. The message is written as raw UTF-8 with no Base64 step,
    ''' and a connect failure just returns.
    ''' </summary>
    Public Shared Sub fsxx_message(ByVal fsip As String, ByVal message As String)
        Dim dfdk As Integer = GlobalVariables.getdfdk(fsip)
        clsDb.log_sc("A开始推送下载文件消息请求 fsip=" + fsip + "  dfdk=" & dfdk & "  " + message)

        If dfdk = 0 Then
            Exit Sub
        End If
        Dim client As New TcpClient()
        client.SendTimeout = 5000
        Try
            client.Connect(fsip, dfdk)
        Catch ex As Exception
            client.Close()
            clsDb.log_sc("fsxx_message推送文件消息请求 IP消息发送失败fsxx_message,所以删除IP" + fsip + "   dfdk=" & dfdk)
            Exit Sub
        End Try
        Dim stream As NetworkStream = client.GetStream()
        Dim bytes As Byte() = Encoding.UTF8.GetBytes(message)
        stream.Write(bytes, 0, bytes.Length)

        stream.Close()
        client.Close()
    End Sub

    ''' <summary>
    ''' Same behaviour as fsxx_message, but it takes a single ipmessage object so it can serve
    ''' directly as a thread start routine.
    ''' </summary>
    Public Shared Sub fsxx_message_dxc(obj As Object)

        Dim ip As String = CType(obj, ipmessage).ip
        Dim message As String = CType(obj, ipmessage).message
        Dim dfdk As Integer = GlobalVariables.getdfdk(ip)
        clsDb.log_sc("B开始发送下载文件消息请求" + message + "  ip=" + ip)
        If dfdk = 0 Then
            Exit Sub
        End If
        Dim client As New TcpClient()
        client.SendTimeout = 5000
        Try
            client.Connect(ip, dfdk)
        Catch ex As Exception
            client.Close()
            clsDb.log_sc("fsxx_message_dxc推送IP注册消息，IP消息发送失败fsxx_message_dxc,所以删除IP" + ip)
            Exit Sub
        End Try
        Dim stream As NetworkStream = client.GetStream()

        Dim bytes As Byte() = Encoding.UTF8.GetBytes(message)
        stream.Write(bytes, 0, bytes.Length)

        stream.Close()
        client.Close()
    End Sub


End Class
