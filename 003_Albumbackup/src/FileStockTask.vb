Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

Public Class FileStockTask
    Private Const sUserAgent As String = "Mozilla/4.0 (compatible; MSIE 7.0; Windows NT 5.2; .NET CLR 1.1.4322; .NET CLR 2.0.50727)"
    Private Const sContentType As String = "application/x-www-form-urlencoded"
    Private Const sRequestEncoding As String = "gb2312"
    Private Const sResponseEncoding As String = "gb2312"
    Public filePath As String
    Public ipAddress As IPAddress

    Public StopThread As Boolean = True '''''''''''''''''''''''''''''''' 是否循环开关

    Private Form_new As Form1 '定义form1为Form_new

    Public Sub New(Optional Form_new As Form1 = Nothing)
        Me.Form_new = Form_new
    End Sub

    Public Sub Server()
        Dim listener As New TcpListener(IPAddress.Any, Port)
        Try
            listener.Start()
        Catch ex As Exception
            log_sc(Port & " 重新启动失败，可能 " & Port & "继续在运行.")
            Return
        End Try

        log_sc("等待连接... " & Port)

        While (StopThread)

            Dim client As TcpClient = listener.AcceptTcpClient()
            client.SendTimeout = 5000
            log_sc("1.已连接到客户端.")

            Dim remoteEndPoint As System.Net.IPEndPoint = client.Client.RemoteEndPoint
            Dim remoteIp As System.Net.IPAddress = remoteEndPoint.Address
            Dim remoteIpString As String = remoteIp.ToString()
            log_sc("1.Connected from: " & remoteIpString)

            Dim stream As NetworkStream = client.GetStream()
            Dim data As Byte() = New Byte(10 * 1024 * 5) {}
            Dim bytesRead As Int32
            Dim received As String = ""

            While True
                Try
                    bytesRead = stream.Read(data, 0, data.Length)

                    If bytesRead = 0 Then
                        log_sc("客户端已关闭连接.")
                        Exit While '跳出循环
                    End If
                    received &= Encoding.UTF8.GetString(data, 0, bytesRead)
                Catch ex As Exception
                    received = ""
                    Exit While
                End Try
            End While

            log_sc(Port & "接收到消息" & received & " remoteIpString=" & remoteIpString)
            stream.Close()
            client.Close()

            '收到注册消息
            Dim decodedBytes As Byte()
            Dim decodedString As String
            Try
                decodedBytes = Convert.FromBase64String(received)

                decodedString = Encoding.UTF8.GetString(decodedBytes)
            Catch ex As Exception
                decodedString = ""
            End Try

            log_sc(Port & "接收到注册消息" & decodedString & " remoteIpString=" & remoteIpString)

            '数据内容
            Dim message_array() As String
            message_array = Split(decodedString, ",")
            If message_array(0) = "2" And message_array.Count = 9 Then
                Dim shijian_md5 = message_array(1)

                '验证MD5值
                Dim jmmc As String = sjjc_md5(pass & remoteIpString)
                If (jmmc = shijian_md5) Then
                    '计算成功
                    If remoteIpString <> hy.ip Then

                        If getwym(remoteIpString) = "" Then
                            '添加到主机列表
                            AddOrUpdateHost(message_array(2), remoteIpString, Convert.ToInt32(message_array(3)), message_array(4), message_array(5), message_array(7), message_array(8))
                            Dim wddk As Integer = getwddk(message_array(4))
                            Dim wddk_cswj As Integer = getwddk_cswj(message_array(4))
                            qd_server(wddk, remoteIpString)
                            fswj_server(wddk_cswj, remoteIpString)
                            TasksClass_fswj.fsxx(message_array(4), 0, Form_new)
                            Form_new.list()
                        Else
                            ' 更新主机列表信息
                            '添加到主机列表
                            AddOrUpdateHost(message_array(2), remoteIpString, Convert.ToInt32(message_array(3)), message_array(4), message_array(5), message_array(7), message_array(8))
                            Dim wddk As Integer = getwddk(message_array(4))
                            Dim wddk_cswj As Integer = getwddk_cswj(message_array(4))
                            If wddk > 0 Then
                                If IsPortInUse(wddk) = False Then
                                    qd_server(wddk, remoteIpString)
                                End If
                            End If

                            If wddk_cswj > 0 Then
                                If IsPortInUse(wddk_cswj) = False Then
                                    fswj_server(wddk_cswj, remoteIpString)
                                End If
                            End If
                            Form_new.list()
                        End If
                        'form1  删除无用数据
                        If message_array(6) = 0 Then
                            TasksClass_fswj.fsxx(message_array(4), 1, Form_new)
                        End If

                        '循环遍历HostList并输出
                        Try
                            For Each host As HostInfo In HostList
                                log_sc("udp stock Name:" & host.Name & ", IP: " & host.IP & ",wddk:" & host.wddk & ",dfdk:" & host.dfdk & ",wddk_cswj:" & host.wddk_cswj)
                            Next
                        Catch ex As Exception

                        End Try

                    End If

                End If

            End If
        End While

        listener.Stop()

    End Sub

    '启动任务转发	serverIpAddress
    Private Sub qd_server(dk As Integer, ip As String)
        Dim resumableTask As New jswj_TasksClass_Server(Form_new)
        Dim thread As New Thread(AddressOf resumableTask.Server)
        resumableTask.serverPort = dk
        resumableTask.ipbs = ip
        thread.Start()
    End Sub

    '启动文件任务	serverIpAddress
    Private Sub fswj_server(dk As Integer, ip As String)
        Dim resumableTask As New TasksClass_Server()
        Dim thread As New Thread(AddressOf resumableTask.Server)
        resumableTask.ipbs = ip
        resumableTask.port = dk
        thread.Start()
    End Sub

End Class
