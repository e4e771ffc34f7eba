Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading

''' <summary>
''' Listens for UDP registration broadcasts. It records each accepted peer and starts the two
''' per-peer TCP servers for it.
''' </summary>
Public Class udp_TasksClass
    Private Form_new As Form1
    Public Sub New(Optional ByVal Form_new As Form1 = Nothing)
        Me.Form_new = Form_new
    End Sub
    ''' <summary>
    ''' Binds GlobalPort.udpPort on every interface and loops forever. The loop blocks in Receive
    ''' and handles one datagram per pass.
    ''' </summary>
    Public Sub js()
        Dim udpClient As New UdpClient()
        clsDb.log_sc("UDB监听服务启动")
        Dim localEndPoint As New IPEndPoint(IPAddress.Any, GlobalPort.udpPort)
        udpClient.Client.Bind(localEndPoint)

        While True

            Dim remoteEndPoint As New IPEndPoint(IPAddress.Any, 0)
            Dim receiveBytes As Byte() = udpClient.Receive(remoteEndPoint)
            Dim message As String = Encoding.ASCII.GetString(receiveBytes)
            clsDb.log_sc("UDB监听收到消息" + message)
            ' Updated for every datagram, including ones that are later rejected.
            GlobalPort.datesj = Now()

            Dim decodedBytes As Byte()
            Dim decodedString As String
            Try
                decodedBytes = Convert.FromBase64String(message)
                decodedString = System.Text.Encoding.UTF8.GetString(decodedBytes)
            Catch ex As Exception
                ' Text that is not valid Base64 becomes "", which splits into one field and is
                ' ignored by the count check.
                decodedString = ""
            End Try

            clsDb.log_sc("UDB监听收到消息" + decodedString)
            Dim message_array As String() = Split(decodedString, ",")
            ' Only messages with exactly nine comma-separated fields are checked. The hash at
            ' index 1 must equal sjjc_md5 of pass plus the sender address, and index 4 must pass
            ' Globalsblist.issblist.
            If message_array.Count = 9 Then
                Dim jmmc As String = hf_class.sjjc_md5(GlobalPort.pass + remoteEndPoint.Address.ToString)
                If jmmc = message_array(1) And Globalsblist.issblist(message_array(4)) Then

                    ' Datagrams coming from this machine's own address are ignored.
                    If Not remoteEndPoint.Address.ToString = GlobalHy.hy.ip Then
                        Dim wym As String = GlobalVariables.getwym(remoteEndPoint.Address.ToString)
                        ' A sender unknown to getwym is added using fields 2, 3, 4, 5, 7 and 8.
                        ' Both servers are then started on its stored ports and this machine's
                        ' registration is sent back.
                        If wym = "" Then
                            GlobalVariables.AddOrUpdateHost(message_array(2), remoteEndPoint.Address.ToString, Convert.ToInt32(message_array(3)), message_array(4), message_array(5), message_array(7), message_array(8))
                            Dim wddk As Integer = GlobalVariables.getwddk(message_array(4))
                            Dim wddk_cswj As Integer = GlobalVariables.getwddk_cswj(message_array(4))
                            qd_server(wddk, remoteEndPoint.Address.ToString)
                            fswj_server(wddk_cswj, remoteEndPoint.Address.ToString)
                            TasksClass_fswj.fsxx(message_array(4), 0, Me.Form_new)     '推出注册消息

                        Else
                            ' A known sender is updated. Each server is restarted only when its
                            ' port is above 0 and not in use, and registration is resent only when
                            ' wddk_cswj is above 0.
                            GlobalVariables.AddOrUpdateHost_gb(message_array(2), remoteEndPoint.Address.ToString, Convert.ToInt32(message_array(3)), message_array(4), message_array(8))
                            Dim wddk As Integer = GlobalVariables.getwddk(message_array(4))
                            Dim wddk_cswj As Integer = GlobalVariables.getwddk_cswj(message_array(4))

                            If wddk > 0 Then
                                If Not hf_class.IsPortInUse(wddk) Then
                                    qd_server(wddk, remoteEndPoint.Address.ToString)
                                End If

                            End If

                            If wddk_cswj > 0 Then
                                If Not hf_class.IsPortInUse(wddk_cswj) Then
                                    fswj_server(wddk_cswj, remoteEndPoint.Address.ToString)
                                End If

                                TasksClass_fswj.fsxx(message_array(4), 0, Me.Form_new)     '推出注册消息

                            End If
                        End If


                    End If
                Else
                    clsDb.log_sc("USB接受消息校验错误")
                End If
            End If


        End While
    End Sub

    ''' <summary>
    ''' ipbs and serverPort are set before Thread.Start, so the new thread sees both values.
    ''' </summary>
    Private Sub qd_server(ByVal dk As Integer, ByVal ip As String)
        Dim TasksClass As New jswj_TasksClass_Server(Form_new) ' 创建c TasksClass类的实例
        Dim Thread As New Thread(AddressOf TasksClass.Server)
        TasksClass.ipbs = ip
        TasksClass.serverPort = dk
        Thread.Start()
    End Sub

    ''' <summary>
    ''' Starts a TasksClass_Server on port dk. Server binds every interface; ipbs is used there only
    ''' for logging and by TimerCallback.
    ''' </summary>
    Private Sub fswj_server(ByVal dk As Integer, ByVal ip As String)
        Dim TasksClass As New TasksClass_Server() ' 创建c TasksClass类的实例
        Dim Thread As New Thread(AddressOf TasksClass.Server)
        TasksClass.ipbs = ip
        TasksClass.port = dk
        Thread.Start()
    End Sub
End Class
