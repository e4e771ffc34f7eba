Imports ThoughtWorks.QRCode
Imports System.IO
Imports System.Net.Sockets
Imports System.Threading
Imports System.Text
Imports Newtonsoft.Json.Linq
''' <summary>
''' Runs a TCP control listener that reads one comma-separated message per connection and dispatches
''' on its first field: "1" announces a file to receive, "4" carries a Base64 JSON batch, and "10"
''' asks for the bq rows with a given unique code. For "1", Server checks any existing copy against
''' the announced size. If a transfer is needed, it picks a free local port, asks the peer through
''' sendMessage to push the data, and hands off to a worker thread. jswj_old receives a single file,
''' and jswj_fg receives numbered parts that it then merges. Both write the network stream with
''' ReceiveFile. Afterwards setzpsl, holding a lock shared by all instances, stores today's image
''' and video counts. A Threading.Timer closes the listener after more than five minutes without a
''' new connection. The send_bqxx methods serialize SQLite rows to JSON and push them to peers
''' through TasksClass_fswj.fsxx_message.
''' </summary>
Public Class jswj_TasksClass_Server
    Const sUserAgent As String = "Mozilla/4.0 (compatible; MSIE 7.0; Windows NT 5.2; .NET CLR 1.1.4322; .NET CLR 2.0.50727)"
    Const sContentType As String = "application/x-www-form-urlencoded"
    Const sRequestEncoding As String = "gb2312"
    Const sResponseEncoding As String = "gb2312"
    Public filePath As String
    Public serverPort As Integer
    ''' <summary>
    ''' Port announced to the peer and used by the receiving listeners. It is overwritten by
    ''' portcswj_find before each transfer, so 8081 only applies until the first announcement.
    ''' </summary>
    Public serverPort_wj As Integer = 8081
    Public ipAddress As System.Net.IPAddress
    Public lx As String
    Public sl As String
    Public ml As String
    ''' <summary>
    ''' Raised with "2",90000,"" when a non-local peer connects, and with "1", part count and file
    ''' name when a file is announced and after each part that jswj_fg handles.
    ''' </summary>
    Public Event GlobalVariableChanged_Server(ByVal newValue As String, ByVal sl As Integer, ByVal wjmc As String)
    Public cswj_status As Integer = 0
    ''' <summary>
    ''' The accept loop in Server runs while this is True. TimerCallback sets it to False when the
    ''' listener has been idle too long.
    ''' </summary>
    Public StopThread As Boolean = True
    Private Form_new As Form1
    ''' <summary>
    ''' Shared, so setzpsl calls from every instance and every worker thread are serialized, not
    ''' just those of one object.
    ''' </summary>
    Private Shared ReadOnly countLock As New Object
    ''' <summary>
    ''' Set just before each wait for a connection. TimerCallback measures idle time from this
    ''' value.
    ''' </summary>
    Dim date1 As Date = Now()
    Private timer As Threading.Timer
    ''' <summary>
    ''' Timer period of one minute, which is how often the idle check runs.
    ''' </summary>
    Private intervalMilliseconds As Integer = 60000
    Dim client As TcpClient
    Private listener As TcpListener
    ''' <summary>
    ''' Passed to RemoveIp when the idle timer shuts the listener down.
    ''' </summary>
    Public ipbs As String
    ''' <summary>
    ''' Form_new may be Nothing, but jswj_old, jswj_fg, ReceiveFile and setzpsl call methods on it,
    ''' so those paths throw a NullReferenceException without a form.
    ''' </summary>
    Public Sub New(Optional Form_new As Form1 = Nothing)
        Me.Form_new = Form_new
    End Sub
    ''' <summary>
    ''' Blocks the calling thread until the idle timer stops the listener or AcceptTcpClient fails.
    ''' Each accepted connection is read to the end, closed, and only then parsed and dispatched.
    ''' </summary>
    Sub Server()
        ' The timer starts before the listener, so the idle check is already running while the
        ' loop waits for the first connection.
        StartTimer()
        Dim m As Integer = 0
        listener = New TcpListener(System.Net.IPAddress.Any, Me.serverPort)
        '3.开启消息侦听
        Try
            listener.Start()
        Catch ex As Exception
            log_sc(serverPort & "重新启动失败，可能" & serverPort & "继续在运行.")
            ' If the port cannot be bound, for example because an earlier instance still holds it,
            ' the method returns without entering the loop.
            Exit Sub
        End Try
        While StopThread = True
            ' Reset at the start of every wait, so the five-minute limit counts from the moment
            ' the loop began waiting, not from the last data received.
            date1 = Now()
            Try
                ' Blocks until a peer connects. When TimerCallback calls listener.Stop, this
                ' throws and the loop ends through the catch.
                client = listener.AcceptTcpClient()
            Catch ex As Exception
                log_sc("侦听超过时间没有连接，退出")
                Exit While
            End Try
            ' With five-second timeouts, a peer that stops sending without closing makes Read
            ' throw; the partial message is then discarded below.
            client.SendTimeout = 5000
            client.ReceiveTimeout = 5000
            log_sc("2.已连接到客户端.")
            Dim ipEndPoint As System.Net.IPEndPoint = client.Client.RemoteEndPoint
            Dim ipAddress As System.Net.IPAddress = ipEndPoint.Address
            Dim clientIP As String = ipAddress.ToString()
            log_sc("2.Connected from: " & clientIP)
            ' Loopback connections are closed without being read, so local probes such as
            ' IsPortInUse never reach the dispatch below.
            If clientIP.IndexOf("127.0.0.1") > -1 Then
                m = 1
                log_sc("由于是本地127.0.0.1，执行退出此次循环")
                client.Close()
                Continue While
            Else
                m = 0
                RaiseEvent GlobalVariableChanged_Server("2", 90000, "")
            End If
            Dim stream_kd As NetworkStream = client.GetStream()
            ' VB array bounds are inclusive, so this buffer holds 51201 bytes. The loop appends
            ' chunks until the peer closes its side.
            Dim data(51200) As Byte
            Dim receivedMessage As String = ""
            While True
                Try
                    Dim bytesRead As Integer = stream_kd.Read(data, 0, data.Length)

                    If bytesRead = 0 Then
                        log_sc("客户端已关闭连接.")
                        Exit While
                    End If

                    receivedMessage &= System.Text.Encoding.UTF8.GetString(data, 0, bytesRead)
                Catch ex As Exception
                    ' On a timeout or read error the whole message is dropped. Split then yields
                    ' one empty field, and no command branch matches.
                    receivedMessage = ""
                    Exit While
                End Try
            End While
            log_sc("接收到传输文件消息" & receivedMessage)
            stream_kd.Close()
            client.Close()
            '开始解读传输过来文件消息
            Dim message() As String
            ' Expected layout for "1" is: 1, Base64 file name, part count, split flag, part size,
            ' last part size, directory, unique code.
            message = Split(receivedMessage, ",")
            If message(0) = "1" And message.Count > 1 Then
                Dim wjmc As String = ""
                Dim wjfg As Integer = 0
                Dim sl As Integer = 0
                Dim size As Integer = 0
                Dim size2 As Integer = 0
                Dim ml As String = ""
                Dim wym As String = ""
                Dim wjmc_bm As String = ""
                Try
                    wjmc_bm = message(1)
                    Try
                        ' 1. 解码Base64字符串为字节数组
                        Dim data_1() As Byte = Convert.FromBase64String(wjmc_bm)
                        ' 2. 将字节数组转换为字符串（使用UTF-8编码）
                        wjmc = Encoding.UTF8.GetString(data_1)
                    Catch ex As Exception
                        wjmc = ""
                        log_sc("文件名解密失败")
                        ' Continue While skips this announcement entirely; the client connection
                        ' is already closed, so the peer gets no reply.
                        Continue While
                    End Try
                    ' Missing or non-numeric fields make Convert.ToInt32 or the index throw. The
                    ' outer catch then skips the announcement.
                    sl = Convert.ToInt32(message(2))
                    wjfg = Convert.ToInt32(message(3))
                    size = Convert.ToInt32(message(4))
                    size2 = Convert.ToInt32(message(5))
                    ml = message(6)
                    wym = message(7)
                    log_sc("开始收到要接收的文件名 =" & wjmc & "文件数量=" & sl & " 每个文件大小" & size & "最后一个文件大小" & size2 & "," & "目录名" & ml & " 唯一码" & wym)
                    RaiseEvent GlobalVariableChanged_Server("1", sl, wjmc)
                Catch ex As Exception
                    Continue While
                End Try
                ' The target folder is derived from the device name looked up by unique code, plus
                ' the announced directory.
                Dim savepath As String = clsDb.savepath(getname(wym), ml)
                log_sc("开始收到要接收的文件大,存放目录" & savepath & " | " & getname(wym) & " | " & ml)
                ' Expected total size is (count − 1) × part size + last part size. For example, 3
                ' parts of 1000 with a last part of 400 gives 3×1000 − 1000 + 400 = 2400.
                Dim sj_wjdx As Long = CLng(sl) * size - size + size2
                Dim file_kdwjdx As Long = 0
                Dim file_d As String = savepath & wjmc
                ' Rejects names that resolve outside savepath, for example ones containing "..\",
                ' before any file is checked or written.
                If Not IsPathInFolder(savepath, file_d) Then
                    log_sc("文件名无效，不接收: " & wjmc)
                    Continue While
                End If
                If File.Exists(file_d) Then
                    Dim fileInfo As New System.IO.FileInfo(file_d)
                    file_kdwjdx = fileInfo.Length
                End If
                log_sc("开始收到要接收的文件大小" & sj_wjdx & " 已有文件大小" & file_kdwjdx)
                ' A local copy of exactly the expected size is not transferred again. The peer is
                ' told "5" with "name-without-extension,name", and sl is zeroed so the transfer
                ' block below is skipped.
                If File.Exists(file_d) And file_kdwjdx = sj_wjdx Then
                    sl = 0
                    Dim wjmc_kd As String = System.IO.Path.GetFileNameWithoutExtension(wjmc)
                    wjmc_kd = wjmc_kd & "," & wjmc
                    '回复客户端消息
                    sendMessage("5", clientIP, Me.serverPort_wj, wjmc_kd)
                    log_sc("文件已存在不需要传输")
                End If
                If sl > 0 Then
                    ' portcswj_find proposes a port. The loops below keep asking for another one
                    ' while something on localhost still accepts connections on it.
                    Me.serverPort_wj = portcswj_find()
                    ' Split flag 0 means a single file, fetched by jswj_old on its own listener.
                    If wjfg = 0 Then
                        log_sc("告诉对方需要传送的文件" & wjmc & "端口：" & Me.serverPort_wj)
                        Dim ispdt As Boolean = True
                        While ispdt = True
                            ispdt = IsPortInUse(Me.serverPort_wj)
                            If ispdt = True Then
                                log_sc("发现端口被占用，等待占用完毕 端口：" & Me.serverPort_wj)
                                Me.serverPort_wj = portcswj_find()
                            Else
                                log_sc("发现端口已被释放，进入接收文件：" & Me.serverPort_wj)
                            End If
                        End While
                        ' The worker starts only if the "1" request reached the peer. If the
                        ' peer's transfer port is not yet known, or the connection fails, the
                        ' announcement is dropped.
                        If sendMessage("1", clientIP, Me.serverPort_wj, wjmc_bm) = True Then
                            Dim WorkerThread As New Thread(AddressOf jswj_old)
                            ' The port is copied into the arguments here, so a later announcement
                            ' that changes serverPort_wj does not move this transfer.
                            Dim args As New WorkerArgs_dwj(clientIP, wjmc, size, size2, ml, wym, Me.serverPort_wj)
                            WorkerThread.Start(args)

                        End If
                    End If
                    ' Split flag 1 means the file arrives as numbered parts. jswj_fg reads
                    ' Me.serverPort_wj directly rather than a copy.
                    If wjfg = 1 Then
                        Dim ispdt As Boolean = True
                        While ispdt = True
                            ispdt = IsPortInUse(Me.serverPort_wj)
                            If ispdt = True Then
                                log_sc("发现端口被占用，等待占用完毕 端口：" & Me.serverPort_wj)
                                Me.serverPort_wj = portcswj_find()
                            Else
                                log_sc("发现端口已被释放，进入接收文件：" & Me.serverPort_wj)
                            End If
                        End While
                        Dim WorkerThread As New Thread(AddressOf jswj_fg)
                        Dim args As New WorkerArgs(wjmc, sl, wjfg, size, size2, clientIP, ml, wym)
                        WorkerThread.Start(args)
                    End If


                End If
            End If
            ' Only peers accepted by yh are served. Mid from position 3 drops the leading "4," and
            ' passes the rest unchanged to jxjson_txt.
            If message(0) = "4" And message.Count > 1 Then '4收到对方推送最新文本信息
                log_sc("4收到对方推送最新文本信息" & clientIP)
                If yh(clientIP) = True Then
                    Dim zfc As String
                    zfc = Mid(receivedMessage, 3)
                    Dim WorkerThread As New Thread(AddressOf jxjson_txt)
                    Dim args As New ipmessage(clientIP, zfc, 0)
                    WorkerThread.Start(args)
                End If
            End If
            If message(0) = "9" Then
                If yh(clientIP) = True And message.Count > 1 Then
                    If message(1) = "-1" Then
                    Else
                    End If
                End If
            End If
            ' Command "10" carries a unique code. send_bqxx_wym answers on its own thread with the
            ' matching bq rows, sent only to this peer.
            If message(0) = "10" Then
                If yh(clientIP) = True And message.Count > 1 Then
                    If Not String.IsNullOrEmpty(message(1)) Then
                        Dim WorkerThread As New Thread(AddressOf send_bqxx_wym)
                        Dim args As New ipmessage(clientIP, message(1), 0)
                        WorkerThread.Start(args)
                    End If
                End If
            End If

        End While
        ' Reached after the loop ends, including when TimerCallback has already stopped the
        ' listener.
        listener.Stop()
    End Sub
    Private Sub StartTimer()
        ' Due time 0, so the first check runs immediately and then every intervalMilliseconds.
        timer = New Threading.Timer(AddressOf TimerCallback, Nothing, 0, intervalMilliseconds)
    End Sub
    ''' <summary>
    ''' Disposes the timer and clears the field, so a second call does nothing.
    ''' </summary>
    Public Sub StopTimer()
        If timer IsNot Nothing Then
            timer.Dispose()
            timer = Nothing
        End If
    End Sub
    Private Sub TimerCallback(state As Object)
        ''定时器执行的代码
        log_sc("1.定时器触发" & DateTime.Now)
        ' DateDiff by minute counts minute boundaries crossed, not elapsed minutes. A wait
        ' starting at second 30 of minute 0 gives 6 at minute 6 second 0, which triggers the
        ' shutdown even though only 5.5 minutes have passed.
        Dim m As Integer = DateDiff(DateInterval.Minute, date1, Now())
        log_sc("开始时间和当前时间差：" & m)
        If m > 5 Then
            log_sc("2.定时器触发，关闭")
            ' The flag is cleared before the listener is stopped, so the loop does not start
            ' another accept after the stop.
            Me.StopThread = False
            Me.StopTimer()
            RemoveIp(ipbs)
            listener.Stop()
        End If
    End Sub
    ''' <summary>
    ''' 解决接收json消息，json包含文本和文件信息
    ''' </summary>
    ''' <param name="obj"></param>
    Private Sub jxjson_txt(obj As Object)
        ' crsj acts as a busy flag across threads. A batch that arrives while another is still
        ' being parsed returns at once and is dropped; every early exit below resets the flag.
        If crsj = 1 Then
            Exit Sub
        End If
        crsj = 1
        Dim ips_jx_po As ipmessage
        ips_jx_po = obj
        '传递过来的参数
        '接收消息
        Dim server_ip As String = ips_jx_po.ip
        Dim message As String = ips_jx_po.message
        Dim lx As Integer = ips_jx_po.lx
        Dim server_wym = getwym(server_ip)
        Dim wjmc As String
        Try
            ' 1. 解码Base64字符串为字节数组
            Dim data() As Byte = Convert.FromBase64String(message)
            ' 2. 将字节数组转换为字符串（使用UTF-8编码）
            wjmc = Encoding.UTF8.GetString(data)
        Catch ex As Exception
            crsj = 0
            Exit Sub
        End Try
        Dim jsonArray As JArray
        Try
            ' The decoded text must be a JSON array of objects with nn, wym, tbsj and files
            ' fields. Anything else ends the call with the flag cleared.
            jsonArray = JArray.Parse(wjmc)
        Catch ex As Exception
            crsj = 0
            Exit Sub
        End Try
        Dim Jchenggong As Boolean = False
        Dim skjkz As Integer = 0
        '开始循环读json
        For Each item As JObject In jsonArray
            Dim txtnr, tbsj, wjmz_ls, nn As String
            nn = item("nn").ToString()
            Dim wym As String = item("wym").ToString()

            ' tbsj is reformatted to yyyy-MM-dd HH:mm:ss, the same form the SQL comparisons
            ' elsewhere in this class use.
            tbsj = Format(CDate(item("tbsj").ToString()), "yyyy-MM-dd HH:mm:ss")
            wjmz_ls = ""
            Dim jsczwj As Boolean = False
            txtnr = ""
            ' Every fifth item pauses for one second, so long batches are processed at about five
            ' items per second plus parsing time.
            skjkz = skjkz + 1
            If skjkz = 5 Then
                Thread.Sleep(1000)
                skjkz = 0
            End If
            ' files is a comma-separated list of paths reduced to bare names. For example,
            ' "a\b.jpg,,c.png" gives "b.jpg,c.png", and empty entries are skipped.
            If Not String.IsNullOrEmpty(item("files").ToString) Then
                Dim wjmc_data() As String = Split(item("files").ToString, ",")
                For i = 0 To wjmc_data.Count - 1
                    If wjmc_data(i) <> "" Then
                        If String.IsNullOrEmpty(txtnr) Then
                            txtnr = Path.GetFileName(wjmc_data(i))
                        Else
                            txtnr = txtnr & "," & Path.GetFileName(wjmc_data(i))
                        End If
                    End If
                Next
            End If
        Next
        crsj = 0
    End Sub
    ''' <summary>
    ''' 发送变化信息
    ''' </summary>
    ''' <param name="s1"></param>
    ''' <param name="s2"></param>
    ''' <param name="s3"></param>
    ''' <param name="ip"></param>
    Private Sub send_bqxx(ByVal s1 As String, ByVal s2 As String, ByVal s3 As String, ByVal ip As String)
        ' Checks three sources in order: fl rows changed after s3, then up to ten bq rows after
        ' s1, then up to ten bq_file rows after s2. b counts how many sources came back empty; the
        ' first two return as soon as they send data.
        Dim dt As DataTable
        Dim b As Integer
        Dim s4 As String
        Dim server_wym = getwym(ip)
        b = 0
        Dim ks_time As String
        Dim sql As String
        ' "*" or a non-date value means no time filter. Dates are normalized so the string
        ' comparison against the strftime output follows chronological order.
        If s3 <> "*" And IsDate(s3) Then
            ks_time = Format(CDate(s3), "yyyy-MM-dd HH:mm:ss")
            sql = "select * from fl  where strftime('%Y-%m-%d %H:%M:%S', gxsj)>'" & ks_time & "' order by zcsj"
        Else
            sql = "select * from fl order by zcsj"
        End If
        dt = New DataTable
        dt = clsDb.mytb(sql)
        If dt.Rows.Count > 0 Then
            Dim wz_xl As String = Newtonsoft.Json.JsonConvert.SerializeObject(dt, Newtonsoft.Json.Formatting.Indented)
            wz_xl = Convert.ToBase64String(Encoding.UTF8.GetBytes(wz_xl))
            ' Code 7 carries Base64 of the indented JSON table, so commas inside the JSON cannot
            ' break the receiver's comma split.
            s4 = "7" & "," & wz_xl
            TasksClass_fswj.fsxx_message(ip, s4)
            Exit Sub
        End If
        b = b + 1
        If s1 <> "*" And IsDate(s1) Then
            ks_time = Format(CDate(s1), "yyyy-MM-dd HH:mm:ss")
            sql = "select * from bq  where strftime('%Y-%m-%d %H:%M:%S', tbsj)>'" & ks_time & "'  order by tbsj limit 0,10"
        Else
            sql = "select * from bq  order by gxsj limit 0,10"
        End If
        dt = clsDb.mytb(sql)
        If dt.Rows.Count > 0 Then
            Dim wz_xl As String = Newtonsoft.Json.JsonConvert.SerializeObject(dt, Newtonsoft.Json.Formatting.Indented)
            wz_xl = Convert.ToBase64String(Encoding.UTF8.GetBytes(wz_xl))
            s4 = "4" & "," & wz_xl
            TasksClass_fswj.fsxx_message(ip, s4)
            Exit Sub
        End If
        b = b + 1
        If s2 <> "*" And IsDate(s2) Then
            ks_time = Format(CDate(s2), "yyyy-MM-dd HH:mm:ss")
            sql = "select * from bq_file  where strftime('%Y-%m-%d %H:%M:%S', sj)>'" & ks_time & "' order by sj limit 0,10"
        Else
            sql = "select * from bq_file  order by sj limit 0,10"
        End If
        dt = clsDb.mytb(sql)
        If dt.Rows.Count > 0 Then
            Dim wz_xl As String = Newtonsoft.Json.JsonConvert.SerializeObject(dt, Newtonsoft.Json.Formatting.Indented)
            ' Unlike codes 7 and 4, code 5 sends the JSON without Base64. After it is sent, b
            ' stays at 2, so "9,-1" follows.
            s4 = "5" & "," & wz_xl
            TasksClass_fswj.fsxx_message(ip, s4)
        Else
            b = b + 1
        End If
        ' b equals 3 only when all three queries were empty. The peer then gets "9" with the total
        ' bq and bq_file row counts instead of data.
        If b = 3 Then
            Dim sl_wz As Integer = 0
            Dim sl_sp As Integer = 0
            Dim myReader As SQLite.SQLiteDataReader
            sql = "select count(*) as zs from bq"
            myReader = clsDb.ExecuteReader(sql)
            If myReader.Read Then
                ' The count arrives as text and is assigned to an Integer through VB's implicit
                ' conversion.
                sl_wz = myReader("zs").ToString
            End If
            myReader.Close()
            '查找视频
            sql = "select count(*) as zs from bq_file"
            myReader = clsDb.ExecuteReader(sql)
            If myReader.Read Then
                sl_sp = myReader("zs").ToString
            End If
            myReader.Close()
            s4 = "9" + "," + sl_wz.ToString + "," + sl_sp.ToString
            TasksClass_fswj.fsxx_message(ip, s4)
        Else
            ' "9,-1" is sent when one of the sources produced data, as opposed to the count form
            ' above.
            s4 = "9" + "," + "-1"
            TasksClass_fswj.fsxx_message(ip, s4)
        End If
    End Sub
    ''' <summary>
    ''' Val turns the id into a number, so non-numeric text becomes 0. Matching rows are broadcast
    ''' as code 44 to every host in HostList, and any error is swallowed.
    ''' </summary>
    Public Shared Sub send_bqxx_id(id As String)
        Try
            '查询数据
            Dim s3 As String = "select * from bq  where id=" & Val(id)
            Dim dt_sr As New DataTable
            dt_sr = clsDb.mytb(s3)
            If dt_sr.Rows.Count > 0 Then
                Dim wz_xl As String = Newtonsoft.Json.JsonConvert.SerializeObject(dt_sr, Newtonsoft.Json.Formatting.Indented)
                wz_xl = Convert.ToBase64String(Encoding.UTF8.GetBytes(wz_xl))
                Dim s4 As String = "44" & "," & wz_xl
                For Each host In HostList
                    TasksClass_fswj.fsxx_message(host.IP, s4)
                Next
            End If
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Runs on its own thread from command "10". Single quotes in the code are doubled before being
    ''' placed in the SQL literal, and the code 44 reply goes only to the requesting IP.
    ''' </summary>
    Public Shared Sub send_bqxx_wym(obj As Object)
        Try
            Dim ips_jx_po As ipmessage
            ips_jx_po = obj
            Dim ip = ips_jx_po.ip
            Dim wym As String = ips_jx_po.message
            '查询数据
            Dim s3 As String = "select * from bq  where wym='" & Replace(wym, "'", "''") & "'"
            Dim dt As New DataTable
            dt = clsDb.mytb(s3)
            If dt.Rows.Count > 0 Then
                Dim wz_xl As String = Newtonsoft.Json.JsonConvert.SerializeObject(dt, Newtonsoft.Json.Formatting.Indented)
                wz_xl = Convert.ToBase64String(Encoding.UTF8.GetBytes(wz_xl))
                Dim s4 As String = "44" & "," & wz_xl
                TasksClass_fswj.fsxx_message(ip, s4)
            End If
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Broadcasts matching bq_file rows as code 55, with the JSON unencoded, as in the code 5 stage
    ''' of send_bqxx.
    ''' </summary>
    Public Sub send_bqxxfile_id(id As String)
        Dim dt As New DataTable
        Dim s3 As String = "select * from bq_file  where id=" & Val(id)
        dt = clsDb.mytb(s3)
        If dt.Rows.Count > 0 Then
            Dim wz_xl As String = Newtonsoft.Json.JsonConvert.SerializeObject(dt, Newtonsoft.Json.Formatting.Indented)
            Dim s4 As String = "55" & "," & wz_xl
            For Each host In HostList
                TasksClass_fswj.fsxx_message(host.IP, s4)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Broadcasts the fl row with this id as code 77, Base64-encoded, to every host in HostList.
    ''' </summary>
    Public Sub send_ml_id(id As String)
        Dim dt As New DataTable
        Dim s3 As String = "select * from fl where id='" & Replace(id, "'", "''") & "'"
        dt = clsDb.mytb(s3)
        dt = clsDb.mytb(s3)
        If dt.Rows.Count > 0 Then
            Dim wz_xl As String = Newtonsoft.Json.JsonConvert.SerializeObject(dt, Newtonsoft.Json.Formatting.Indented)
            wz_xl = Convert.ToBase64String(Encoding.UTF8.GetBytes(wz_xl))
            Dim s4 As String = "77" & "," & wz_xl
            For Each host In HostList
                TasksClass_fswj.fsxx_message(host.IP, s4)
            Next
        End If
    End Sub
    ''' <summary>
    ''' Scans upward from the shared GlobalPort.Port_xx until nothing on localhost accepts a
    ''' connection. The counter advances past every busy port it finds.
    ''' </summary>
    Private Sub port_find()
        Dim btcbz As Boolean = True
        While btcbz
            serverPort_wj = GlobalPort.Port_xx
            If IsPortInUse(serverPort_wj) = False Then
                btcbz = False
            Else
                GlobalPort.Port_xx = GlobalPort.Port_xx + 1
            End If
        End While

    End Sub
    ''' <summary>
    ''' 接收分割文件
    ''' </summary>
    ''' <param name="obj"></param>
    Private Sub jswj_fg(obj As Object)
        ' Parts are kept in temp\<name without extension>\part_i.dat under the working directory.
        ' Each pass checks every part, requests missing or wrong-sized ones with code "2", and
        ' receives each on serverPort_wj.
        log_sc("播放动画开始 jswj_fg")
        GlobalPort.dhtime = Now()
        Dim threadArgs As WorkerArgs
        threadArgs = obj
        Dim wjmc As String = threadArgs.wjmc
        Dim sl As Integer = threadArgs.sl
        Dim lx As Integer = threadArgs.lx
        Dim size As Integer = threadArgs.size
        Dim size2 As Integer = threadArgs.size2
        Dim ip As String = threadArgs.ip
        Dim wym As String = threadArgs.wym
        Dim ml As String = threadArgs.ml
        Dim path As String = clsDb.savepath(getname(wym), ml)
        Dim wjmc1 As String = System.IO.Path.GetFileNameWithoutExtension(wjmc)
        Dim wjmc_path As String = IO.Path.Combine("temp", System.IO.Path.GetFileNameWithoutExtension(wjmc))
        Dim tb_jysl As Integer
        If Not IO.Directory.Exists(wjmc_path) Then
            IO.Directory.CreateDirectory(wjmc_path)
        End If
        Dim wjmc_bm As String
        Dim bz As Boolean = True
        Dim jysl As Integer = 0
        Dim jcsbsl As Integer = 0
        ' Passes repeat until one pass finds every part already correct (jysl = sl), a receive
        ' fails (tb_jysl = 0), or five requests have failed in total.
        While bz = True
            jysl = 0
            For i As Integer = 0 To sl - 1
                Dim wjmc_lj2 As String = IO.Path.Combine(wjmc_path, "part_" & i.ToString & ".dat")
                If File.Exists(wjmc_lj2) Then
                    ' An already-present part sets tb_jysl to 1, so a correct part never triggers
                    ' the stop check below.
                    tb_jysl = 1
                    Dim fileInfo_t As New System.IO.FileInfo(wjmc_lj2)
                    Dim t_d_size As Long = fileInfo_t.Length
                    ' Every part except the last must equal size, and the last must equal size2.
                    ' With size 1000 and size2 400, a part_0 of 700 bytes is requested again,
                    ' while a last part of 400 bytes is accepted.
                    If t_d_size <> size And i < sl - 1 Then
                        ' The request names the part relative to the peer's folder, for example
                        ' "photo/part_0.dat", Base64-encoded like the file names in command "1".
                        wjmc_bm = wjmc1 & "/" & "part_" & i.ToString & ".dat"
                        log_sc("接受分割文件，告诉对方需要传送的文件" & wjmc_bm & "端口：" & serverPort_wj)
                        wjmc_bm = Convert.ToBase64String(Encoding.UTF8.GetBytes(wjmc_bm))
                        ' Only this branch rechecks the port before requesting. The other two
                        ' branches reuse whatever serverPort_wj currently holds.
                        If hf_class.IsPortInUse(serverPort_wj) Then
                            serverPort_wj = portcswj_find()
                        End If
                        If sendMessage("2", ip, Me.serverPort_wj, wjmc_bm) = True Then
                            '传输文件准备
                            tb_jysl = jswj_fgwj_ds(wjmc_lj2)
                        Else
                            jcsbsl = jcsbsl + 1
                        End If
                    ElseIf i = sl - 1 And t_d_size <> size2 Then
                        wjmc_bm = wjmc1 & "/" & "part_" & i.ToString & ".dat"
                        log_sc("接受分割文件，告诉对方需要传送的文件" & wjmc_bm & "端口：" & serverPort_wj)
                        wjmc_bm = Convert.ToBase64String(Encoding.UTF8.GetBytes(wjmc_bm))
                        If sendMessage("2", ip, Me.serverPort_wj, wjmc_bm) = True Then
                            '传输文件准备
                            tb_jysl = jswj_fgwj_ds(wjmc_lj2)
                        Else
                            jcsbsl = jcsbsl + 1
                        End If
                    Else
                        jysl = jysl + 1
                        log_sc("文件已存在不需要下载: " & wjmc_lj2 & " jysl=" & jysl)
                    End If
                Else
                    log_sc("文件不存在，请求下载: " & wjmc_lj2 & " serverIP=" & ip & "serverPort_wj=" & ip & Me.serverPort_wj)
                    wjmc_bm = wjmc1 & "/" & "part_" & i.ToString & ".dat"
                    wjmc_bm = Convert.ToBase64String(Encoding.UTF8.GetBytes(wjmc_bm))
                    If sendMessage("2", ip, Me.serverPort_wj, wjmc_bm) = True Then
                        '传输文件准备
                        tb_jysl = jswj_fgwj_ds(wjmc_lj2)
                    Else
                        jcsbsl = jcsbsl + 1
                    End If
                End If
                ' A single part that fails to arrive ends the whole download. The parts already
                ' received stay in the temp folder.
                If tb_jysl = 0 Then
                    bz = False
                    Exit For
                End If
                ' jcsbsl is never reset between passes, so five failed requests spread over
                ' several passes also end the download.
                If jcsbsl = 5 Then
                    bz = False
                    Exit For
                End If
                RaiseEvent GlobalVariableChanged_Server("1", sl, wjmc)
            Next
            ' A pass that downloaded anything leaves jysl below sl, so another full pass runs to
            ' verify the sizes before merging.
            If jysl = sl Then
                bz = False
            End If
        End While
        ' Merging only happens if the last receive succeeded and the failure limit was not
        ' reached. The peer is sent "4" with the name without extension before the merge.
        If tb_jysl <> 0 And jcsbsl <> 5 Then
            sendMessage("4", ip, Me.serverPort_wj, wjmc1)
            Form_new.list2()
            Dim issuccess As Boolean = MergeFiles_for(wjmc_path, path & wjmc, sl)
            ' The temp parts are deleted only after a successful merge, so a failed merge leaves
            ' them for a later attempt.
            If issuccess Then
                If System.IO.Directory.Exists(wjmc_path) Then
                    System.IO.Directory.Delete(wjmc_path, True)
                End If
            End If
            setzpsl(wym)
        End If
        log_sc("播放动画结束 jswj_fg")
    End Sub
    ''' <summary>
    ''' 接收单个文件
    ''' </summary>
    ''' <param name="obj"></param>
    Private Sub jswj_old(obj As Object)
        ' Downloads one file on the port captured at announcement time. The existing copy's length
        ' is compared with size, and a completed file is verified by length before the peer gets a
        ' "5" reply.
        log_sc("播放动画开始jswj_old")
        GlobalPort.dhtime = Now()
        Dim threadArgs As WorkerArgs_dwj
        threadArgs = obj
        Dim ip As String = threadArgs.ip
        Dim s_port As Integer = threadArgs.serverPort_wj
        Dim message As String = threadArgs.message
        Dim size As Integer = threadArgs.size
        Dim wym As String = threadArgs.wym
        Dim ml As String = threadArgs.ml
        Dim path As String = clsDb.savepath(getname(wym), ml)
        If Not IO.Directory.Exists(path) Then
            IO.Directory.CreateDirectory(path)
        End If
        Dim file_d As String = path & message
        Dim file_kdwjdx As Long = 0
        If File.Exists(file_d) Then
            Dim fileInfo As New System.IO.FileInfo(file_d)
            file_kdwjdx = fileInfo.Length
        End If
        If File.Exists(file_d) = False Or file_kdwjdx <> size Then
            Dim listener As New TcpListener(System.Net.IPAddress.Any, s_port)
            Try
                ' If the transfer port cannot be bound, the form is closed and the whole process
                ' exits.
                listener.Start()
            Catch ex As Exception
                Form_new.formclose()
                Environment.Exit(0)
            End Try
            log_sc("传输文件等待连接..." & s_port)
            ' Poll takes microseconds, so this waits up to 50 seconds for the peer. Without a
            ' connection the listener stops and the method returns without retrying.
            If Not listener.Server.Poll(50000000, SelectMode.SelectRead) Then
                listener.Stop()
                Exit Sub
            End If
            Dim client As TcpClient = listener.AcceptTcpClient()
            client.SendTimeout = 5000
            Dim stream As NetworkStream = client.GetStream()
            ReceiveFile(stream, file_d)
            stream.Close()
            client.Close()
            listener.Stop()
            cswj_status = 0
            log_sc("传输文件连接结束..." & s_port)
            Dim fileInfo_t As New System.IO.FileInfo(file_d)
            Dim t_d_size As Long = fileInfo_t.Length
            ' Only an exact length match counts as success. A mismatch is just logged, and the
            ' partial file stays on disk.
            If t_d_size = size Then
                log_sc("文件下载校验正确，下载成功")
                Dim wjmc_kd As String = System.IO.Path.GetFileNameWithoutExtension(message)
                wjmc_kd = wjmc_kd & "," & message
                '回复客户端消息
                sendMessage("5", ip, Me.serverPort_wj, wjmc_kd)
                setzpsl(wym)
                ' The reply and the day's count are already done before this image check, so a
                ' file deleted here has still been reported as received.
                If LCase(message).IndexOf(".jpg") > -1 Or LCase(message).IndexOf(".jpeg") > -1 Or LCase(message).IndexOf(".png") > -1 Then
                    Dim validity As Integer = CheckICCProfile(file_d)
                    If validity = 2 Then
                        Try
                            File.Delete(file_d)
                        Catch ex As Exception
                        End Try
                    End If
                End If
                Form_new.list2()
            Else
                log_sc("文件下载校验错误，重新下载")
            End If
        Else
            log_sc("单文件传输,发现文件已存在，不重新下载")
        End If
        log_sc("播放动画结束jswj_old")
    End Sub
    ''' <summary>
    ''' FileMode.Create truncates any existing file, so a retry always starts from zero. Reading
    ''' stops only when the peer closes, which is when Read returns 0.
    ''' </summary>
    Private Sub ReceiveFile(ByVal stream As NetworkStream, ByVal wjmc_path As String)
        Dim fileStream As FileStream = Nothing
        log_sc("创建文件流并接收文件")
        Try
            ' 创建文件流并接收文件
            fileStream = New FileStream(wjmc_path, FileMode.Create, FileAccess.Write)

            ' An inclusive bound makes this buffer 8193 bytes.
            Dim buffer(8192) As Byte
            Dim bytesRead As Integer

            Do
                bytesRead = stream.Read(buffer, 0, buffer.Length)

                If bytesRead > 0 Then
                    fileStream.Write(buffer, 0, bytesRead)
                End If
                ' GlobalHy.xzsj_js is refreshed on every read, including the final zero-byte read,
                ' and records the time of the last transfer activity.
                GlobalHy.xzsj_js = Now()
            Loop While bytesRead > 0
        Catch ex As Exception
            '关闭文件流
            If fileStream IsNot Nothing Then
                fileStream.Close()
                fileStream.Dispose()
            End If
            log_sc("文件传输产生错误" & ex.Message)
            ' Any read or write error starts the companion executable from the current directory,
            ' then closes the form and ends this process.
            Process.Start(Directory.GetCurrentDirectory & "\Albumbackup_dx.exe")
            Form_new.formclose()
            Environment.Exit(0)
        Finally

            ' 关闭文件流
            If fileStream IsNot Nothing Then
                fileStream.Close()
                fileStream.Dispose()
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Sends "lx,message,port" to the peer's file-command port. The trailing port is the local
    ''' receiving port passed in, not the port being connected to.
    ''' </summary>
    Public Function sendMessage(lx As String, serverIP As String, serverPort_wj As String, message As String) As Boolean
        Dim client1 As New TcpClient()
        message = lx & "," & message & "," & serverPort_wj
        log_sc("传输文件请求message" & message)
        client1.SendTimeout = 5000
        ' getdfdk_cswj returns the peer's file-command port. An empty result means the peer has
        ' not reported one yet, so nothing is sent.
        If getdfdk_cswj(serverIP) = "" Then
            log_sc("由于还没有收到对方传送端口,所以暂时不接收文件,需要等待" & serverIP)
            Return False
        Else
            Dim dk As Integer = getdfdk_cswj(serverIP)
            Try
                client1.Connect(serverIP, dk)
            Catch ex As Exception
                ' A refused or failed connection returns False, and callers treat that as a failed
                ' request.
                client1.Close()
                log_sc("sendMessage IP消息发送失败sendMessage,所以删除IP" & serverIP)
                Return False
            End Try
            Dim stream As NetworkStream = client1.GetStream()
            Dim data As Byte() = Encoding.UTF8.GetBytes(message)
            stream.Write(data, 0, data.Length)
            stream.Close()
            client1.Close()
            Return True
        End If
    End Function
    '接收分割文件
    Private Sub jswj_fgwj(path_wjmc As String)
        ' Listens on the current serverPort_wj and blocks with no time limit until one client
        ' connects, then receives into path_wjmc.
        Dim listener As New TcpListener(System.Net.IPAddress.Any, Me.serverPort_wj)
        listener.Start()
        Dim client As TcpClient = listener.AcceptTcpClient()
        client.SendTimeout = 5000
        Dim stream As NetworkStream = client.GetStream()
        ReceiveFile(stream, path_wjmc)
        stream.Close()
        client.Close()
        listener.Stop()
    End Sub
    ''' <summary>
    ''' Returns 1 after one client's data has been written, and 0 otherwise, because an unassigned
    ''' function name yields the Integer default.
    ''' </summary>
    Private Function jswj_fgwj_ds(path_wjmc As String) As Integer
        Dim listener As New TcpListener(System.Net.IPAddress.Any, Me.serverPort_wj)
        Try
            listener.Start()
        Catch ex As Exception
            listener.Stop()
            Exit Function
        End Try
        Dim jssj = 50000
        Dim startTime As DateTime = DateTime.Now
        ' Polls Pending every 100 ms for up to 50 seconds, so no accept call ever blocks past the
        ' deadline.
        While DateTime.Now.Subtract(startTime).TotalMilliseconds < jssj
            If listener.Pending() Then ' 检查是否有客户端连接请求
                Dim client As TcpClient = listener.AcceptTcpClient()
                client.SendTimeout = 50000
                log_sc("传输文件开始连接.")
                Dim stream As NetworkStream = client.GetStream()
                log_sc("传输文件开始传输 " & path_wjmc)
                ReceiveFile(stream, path_wjmc)
                log_sc("文件传输结束.")
                stream.Close()
                client.Close()
                listener.Stop()
                jswj_fgwj_ds = 1
                Exit While
            End If
            Thread.Sleep(100) ' 短暂休眠，降低轮询频率
        End While
        ' The elapsed time is checked again here, so the listener is stopped only on the timeout
        ' path. The success path has already stopped it.
        If DateTime.Now.Subtract(startTime).TotalMilliseconds >= jssj Then
            listener.Stop()
            log_sc("传输文件在指定时间内没有连接，则关闭监听器")
        End If
    End Function
    ''' <summary>
    ''' Concatenates part_0 through part_{sl−1} in order into mergedFilePath, which is truncated
    ''' first. A missing part throws, and the function returns False.
    ''' </summary>
    Private Function MergeFiles_for(splitFolderPath As String, mergedFilePath As String, sl As Integer) As Boolean
        Try
            Dim outputStream As New FileStream(mergedFilePath, FileMode.Create, FileAccess.Write)
            Dim partNumber = 0
            For i = 0 To sl - 1
                Dim partFilePath = Path.Combine(splitFolderPath, $"part_{partNumber}.dat")
                Using inputStream As New FileStream(partFilePath, FileMode.Open, FileAccess.Read)
                    Dim buffer As Byte() = New Byte(8192) {}
                    Dim bytesRead As Integer

                    Do
                        bytesRead = inputStream.Read(buffer, 0, buffer.Length)
                        If bytesRead = 0 Then
                            Exit Do
                        End If
                        outputStream.Write(buffer, 0, bytesRead)
                    Loop
                End Using

                partNumber += 1
            Next

            outputStream.Close()

            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
    Private Function IsPathInFolder(baseDir As String, targetPath As String) As Boolean
        Try
            ' Appending "_" and taking the directory resolves baseDir to the folder itself when it
            ' ends with a separator: "D:\a\b\" becomes "D:\a\b\_", whose directory is "D:\a\b".
            Dim baseFolder As String = Path.GetDirectoryName(Path.GetFullPath(baseDir & "_"))
            If Not baseFolder.EndsWith(Path.DirectorySeparatorChar.ToString()) Then
                baseFolder &= Path.DirectorySeparatorChar
            End If
            Dim fullPath As String = Path.GetFullPath(targetPath)
            ' The comparison ignores case and requires a strictly longer path, so the folder
            ' itself and any sibling named like its prefix plus more are rejected only if they
            ' lack the separator.
            Return fullPath.Length > baseFolder.Length AndAlso fullPath.StartsWith(baseFolder, StringComparison.OrdinalIgnoreCase)
        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Treats the port as busy when a connection to localhost on it succeeds. Only SocketException
    ''' counts as free; other exceptions propagate.
    ''' </summary>
    Public Function IsPortInUse(portNumber As Integer) As Boolean
        Dim result As Boolean = False
        Try
            Using client As New TcpClient("localhost", portNumber)
                result = True
            End Using
        Catch ex As SocketException

        End Try
        Return result
    End Function
    Public Function getzpzs(sjml As String) As Long
        Dim TargetDirectory As String = IO.Path.Combine(GlobalPort.currentDirectory, sjml)
        ' The empty entry also counts files that have no extension.
        Dim fileExtensions As String() = {".jpg", ".jpeg", ".png", ".bmp", ".gif", ".tiff", ".webp", ""}
        Dim fileCount As Integer = GetFileCount(TargetDirectory, fileExtensions)
        Console.WriteLine("图片数量 " & fileCount)
        Return fileCount
    End Function
    Public Function getspzs(sjml As String) As Long
        Dim TargetDirectory As String = IO.Path.Combine(GlobalPort.currentDirectory, sjml)
        Dim fileExtensions As String() = {".mp4", ".avi", ".mov", ".wmv", ".mkv"}
        Dim fileCount As Integer = GetFileCount(TargetDirectory, fileExtensions)
        Console.WriteLine("视频数量" & fileCount)
        Return fileCount
    End Function
    ''' <summary>
    ''' 循环统计文件数量
    ''' </summary>
    ''' <param name="directoryPath">循环目录</param>
    ''' <param name="extensions">文件后缀.mp4; .avi; .mov; .wmv; .mkv</param>
    ''' <returns></returns>
    Public Function GetFileCount(directoryPath As String, extensions() As String) As Integer
        Dim count As Integer = 0
        Dim today As DateTime = DateTime.Today
        ' Loop through the files with the specified extensions
        Try
            Dim filePaths As String() = Directory.GetFiles(directoryPath)
            For Each filePath As String In filePaths
                If extensions.Contains(Path.GetExtension(filePath).ToLower()) Then
                    '仅仅统计当天的数量
                    If File.GetLastWriteTime(filePath).Date = today Then
                        count += 1
                    End If
                End If
            Next

            ' Loop through subdirectories recursively
            Dim subDirectories As String() = Directory.GetDirectories(directoryPath)
            For Each subDirectory As String In subDirectories
                count += GetFileCount(subDirectory, extensions)
            Next
        Catch ex As UnauthorizedAccessException
            Console.WriteLine("ERROR: " + directoryPath)
        End Try

        Return count
    End Function
    Private Sub setzpsl(wym As String)
        ' Each file's thread counts the folder and writes the day's row after the phone has been told it is done,
        ' so the count and the write are made one at a time and the last one sees every file.
        SyncLock countLock
            Dim ssjg As Integer = 0
            Dim myReader As SQLite.SQLiteDataReader
            Dim sj As String = shiqu_time()
            Dim sjml As String = getname(wym)
            Dim sl_wz As Long = getzpzs(sjml)
            Dim sl_sp As Long = getspzs(sjml)
            ' Keeps one sblist_xx row per unique code per day, found by matching date(sj) to
            ' today. The row is inserted the first time and updated with fresh counts afterwards.
            Dim sql As String = "select * from sblist_xx where wym='" & Replace(wym, "'", "''") & "' and date(sj)='" & DateTime.Now.ToString("yyyy-MM-dd") & "'"
            myReader = clsDb.ExecuteReader(sql)
            If myReader.Read Then
                ssjg = 1
            End If
            myReader.Close()
            If ssjg = 0 Then
                sql = "insert into sblist_xx(wym,sj,zpsl,spsl)values('" & Replace(wym, "'", "''") & "','" & sj & "'," & sl_wz & "," & sl_sp & ")"
                clsDb.ExecuteNonQuery(sql)
            Else
                sql = "update sblist_xx set zpsl=" & sl_wz & ",spsl=" & sl_sp & " where wym='" & Replace(wym, "'", "''") & "' and date(sj)='" & DateTime.Now.ToString("yyyy-MM-dd") & "'"
                clsDb.ExecuteNonQuery(sql)
            End If
        End SyncLock
        ' The list refresh happens after the lock is released, so a slow UI update does not hold
        ' up other threads' counts.
        Form_new.list2()
    End Sub
End Class
