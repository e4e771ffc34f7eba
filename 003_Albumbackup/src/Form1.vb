' Runs the main window of a photo and video backup receiver that stays in the tray. Form1_Load
' stops if another copy is already running, starts the update check, loads the saved devices from
' SQLite and collects private IPv4 addresses. It then starts the server, broadcast and UDP threads
' and fills both lists. ListView1 shows one row per device, with photo and video counts taken from
' files under currentDirectory. lvwTx shows sblist_xx rows joined to device names. Other threads
' reach the form only through list, list2, message, formclose and fzsj, which use Invoke to move
' onto the UI thread.
Imports System.Web.Services.Protocols
Imports System.Windows.Input
Imports Newtonsoft.Json
Imports System.Threading
Imports System.Net.Mail
Imports System.Net
Imports System.Text
Imports System.IO

Imports System.Data.SQLite
Imports ThoughtWorks.QRCode.Codec
Imports ThoughtWorks.QRCode.Codec.Data


Public Class Form1
    ''' <summary>
    ''' Passed to the update check as text and shown in the tray tooltip.
    ''' </summary>
    Public Shared myVer As Integer = 1
    ' 捕获 FormClosing 事件
    Private Sub Form1_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        ' Only the user's close is turned into hiding; Application.Exit from the update check ends the program,
        ' so the tray icon goes first, as on the other ways out.
        If e.CloseReason <> CloseReason.UserClosing Then
            formclose()
            Exit Sub
        End If
        ' 阻止窗口关闭
        e.Cancel = True
        ' 隐藏窗口
        Me.Hide()
    End Sub
    ' 下载任务对象
    Dim Tasks_server As New FileStockTask(Me)
    Dim Tasks_jswj As New jswj_TasksClass_Server(Me)
    Dim Tasks_fswj As New TasksClass_Server
    ''' <summary>
    ''' Shared by sbhost and lvwTx_load. Each closes it before the next query. In this class both
    ''' run on the UI thread, and lvwTx_load is reached from other threads only through list2's
    ''' Invoke.
    ''' </summary>
    Dim Reader As SQLiteDataReader
    Dim listwym As String = ""
    ''' <summary>
    ''' When the next refresh finds nothing selected, the saved value is kept, so the last selected
    ''' row is selected again.
    ''' </summary>
    Dim selectedIndex As Integer = -1 ' 当前选中的索引
    Dim isTest As String = "-1"
    Dim help As New help
    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Global_language.csh()
        Me.csh()

        ' jsbmc names the program in the duplicate-instance message and in the tray tooltip.
        jsbmc = "BackupAlbum"
        Dim instance() As Process
        instance = Process.GetProcessesByName(Process.GetCurrentProcess.ProcessName)
        ' GetProcessesByName includes this process, so an upper bound above 0 means another
        ' process with the same name is already running. End stops the program before any thread
        ' or server starts.
        If UBound(instance) > 0 Then
            MessageBox.Show(jsbmc & Global_language.language.GetString("frmdef_str1"), Global_language.language.GetString("frmdef_str2"), MessageBoxButtons.OK, MessageBoxIcon.Information)
            Me.Dispose()
            End
            Exit Sub
        End If


        ' The update check runs on its own thread so loading is not held up while it works. Both
        ' values are handed over as text.
        Dim updateCheck As New TasksClass_up
        updateCheck.isTest = isTest
        updateCheck.myVer = myVer.ToString
        Dim updateThread As New Thread(AddressOf updateCheck.CheckAndUpdate)
        updateThread.Start()

        loadxt()
        Label1.Text = Global_language.language.GetString("form_a1") & ":" & currentDirectory
        Label2.Text = Global_language.language.GetString("form_a2")

        Me.Text = "BackupAlbum -  " & GlobalPort.name

        Dim appDirectory As String = AppDomain.CurrentDomain.BaseDirectory
        Dim iconFilePath As String = appDirectory & "file.ico"

        NotifyIcon1.Icon = New Icon(iconFilePath)
        NotifyIcon1.Visible = True
        ' "#000" pads to three digits, so with myVer = 1 the tooltip reads "BackupAlbum1.001".
        NotifyIcon1.Text = jsbmc & "1." & Format(myVer, "#000")


        ' Starts minimized, out of the taskbar and hidden, so only the tray icon shows.
        ' NotifyIcon1_MouseDoubleClick brings the window back.
        Me.WindowState = FormWindowState.Minimized
        Me.ShowInTaskbar = False '使窗体不在任务栏显示 
        Me.Hide()
        ' sbhost runs before list_load, and hqip fills wdip, wdip1 and wdip2 before openserver
        ' starts the server threads.
        sbhost()
        list_load()
        hqip()
        openserver()

        Dim Tasks As New udp_TasksClass(Me)
        Dim udpThread As New Thread(AddressOf Tasks.js)
        udpThread.Start()

        ' An empty filter still narrows to the selected device when a ListView1 row is selected;
        ' see lvwTx_load.
        lvwTx_load("")


    End Sub
    '初始化设备
    Private Sub sbhost()
        ' Every saved device is passed on with all eight columns as text. A DBNull column becomes
        ' an empty string through ToString.
        Dim sql As String = "select * from sblist"
        Reader = clsDb.ExecuteReader(sql)
        Do While Reader.Read

            Globalsblist.AddOrUpdateSb(Reader("name").ToString, Reader("wym").ToString, Reader("zcsj").ToString, Reader("zpgxsj").ToString, Reader("spgxsj").ToString, Reader("lxsj").ToString, Reader("ip").ToString, Reader("port").ToString)
        Loop

        Reader.Close()
    End Sub

    Sub list()
        If Me.InvokeRequired Then
            ' list, list2, message, formclose and fzsj serve callers on other threads. Invoke
            ' runs the update on the UI thread and waits until it finishes.
            Me.Invoke(New Action(AddressOf list_load))

        Else
            list_load()
        End If
    End Sub

    Public Sub message(ByVal newValue As String, ByVal ii As Integer)
        If Me.InvokeRequired Then
            ' ii = 0 shows the text in black and any other value shows it in red.
            Me.Invoke(New Action(Of String, Integer)(AddressOf UpdateUI), newValue, ii)
        Else
            UpdateUI(newValue, ii)
        End If
    End Sub

    Private Sub UpdateUI(ByVal str As String, ByVal ii As Integer)
        Label2.Text = str
        If ii = 0 Then
            Label2.ForeColor = Color.Black
        Else
            Label2.ForeColor = Color.Red
        End If
    End Sub
    '设备文件
    Public Sub list2()
        If Me.InvokeRequired Then
            ' listwym is only the fallback filter, because lvwTx_load uses the selected device
            ' whenever one is selected.
            Me.Invoke(New Action(Of String)(AddressOf lvwTx_load), listwym)

        Else
            lvwTx_load(listwym)

        End If
    End Sub

    '接收文件显示
    Public Sub lvwTx_load(wym As String)
        ' Clear removes the columns as well as the rows, so every call adds them again. A selected
        ' ListView1 row overrides the wym argument. For example, ToolStripButton6 passes "" but
        ' still gets only the selected device's rows.
        lvwTx.Clear()
        If ListView1.SelectedItems.Count > 0 Then
            Dim selectedItem As ListViewItem = ListView1.SelectedItems(0)
            wym = selectedItem.SubItems(0).Text

        End If
        With lvwTx
            .View = View.Details ' This gives you column heading
            ' The zero-width first column holds the wym and stays hidden.
            .Columns.Add("ColumnHeader", "id", 0, HorizontalAlignment.Center, "")
            .Columns.Add("ColumnHeader", Global_language.language.GetString("form_a3"), 148, HorizontalAlignment.Center, "")
            .Columns.Add("ColumnHeader", Global_language.language.GetString("form_a4"), 90, HorizontalAlignment.Center, "")
            .Columns.Add("ColumnHeader", Global_language.language.GetString("form_a5"), 90, HorizontalAlignment.Center, "")
            .Columns.Add("ColumnHeader", Global_language.language.GetString("form_a6"), 90, HorizontalAlignment.Center, "")
            .Columns.Add("ColumnHeader", Global_language.language.GetString("form_a7"), 90, HorizontalAlignment.Center, "")
            .SmallImageList = ImageList1
        End With
        lvwTx.Columns.Item(0).TextAlign = HorizontalAlignment.Right

        Dim sql As String

        If String.IsNullOrEmpty(wym) Then
            ' The inner join leaves out rows whose wym has no device in sblist. Newest id comes
            ' first.
            sql = "select a.*,b.name from sblist_xx  a inner join sblist b on a.wym=b.wym  order by a.id desc"
        Else
            ' Single quotes are doubled so that a wym containing ' stays inside the SQL string
            ' literal.
            sql = "select a.*,b.name from sblist_xx a inner join sblist b on a.wym=b.wym where a.wym='" & wym.Replace("'", "''") & "' order by a.id desc"
        End If


        Reader = clsDb.ExecuteReader(sql)
        ' Finally closes the shared Reader even when CDate or CLng throws on a bad value, so it is
        ' not left open for the next query.
        Try
            Do While Reader.Read
                Dim itm As New ListViewItem(Reader("wym").ToString, Reader("wym").ToString)
                itm.SubItems.Add(Reader("name").ToString)
                Dim strDate As String = CDate(Reader("sj").ToString).ToString("yyyy-MM-dd")
                itm.SubItems.Add(strDate)
                itm.SubItems.Add(Reader("zpsl").ToString)
                itm.SubItems.Add(Reader("spsl").ToString)
                ' The total is photos plus videos, so zpsl 12 and spsl 3 give 15. CLng throws on
                ' an empty column.
                Dim zsl As Long = CLng(Reader("zpsl").ToString)
                zsl += CLng(Reader("spsl").ToString)
                itm.SubItems.Add(zsl)

                lvwTx.Items.Add(itm)
            Loop
        Finally
            Reader.Close()
        End Try

        ' Refreshes the status-bar counts for the same selection.
        zstj()
    End Sub

    ''' <summary>
    ''' Rebuilds ListView1 from sbList. Each device's folder, currentDirectory combined with its
    ''' name, is walked twice per refresh: once for images and once for videos.
    ''' </summary>
    Sub list_load()

        ' The selection is saved before Clear removes it.
        If ListView1.SelectedItems.Count > 0 Then
            selectedIndex = ListView1.SelectedIndices(0)
        End If


        ListView1.Clear()
        With ListView1
            .View = View.Details ' This gives you column heading
            .Columns.Add("ColumnHeader", "id", 0, HorizontalAlignment.Center, "")
            .Columns.Add("ColumnHeader", Global_language.language.GetString("form1_a1"), 148, HorizontalAlignment.Center, "")
            .Columns.Add("ColumnHeader", Global_language.language.GetString("form_a8"), 148, HorizontalAlignment.Center, "")
            .Columns.Add("ColumnHeader", Global_language.language.GetString("form_a9"), 148, HorizontalAlignment.Center, "")
            .Columns.Add("ColumnHeader", Global_language.language.GetString("form_a10"), 148, HorizontalAlignment.Center, "")
            .Columns.Add("ColumnHeader", Global_language.language.GetString("form_a11"), 148, HorizontalAlignment.Center, "")
            .SmallImageList = ImageList1
        End With

        Dim zpzs, spzs, zzs As Long
        For Each sbItem As SBInfo In sbList
            ' The wym is both the row text and the image key. ToolStripButton5 reads the key back
            ' to delete the device.
            Dim itm As New ListViewItem(sbItem.wym, sbItem.wym)
            itm.SubItems.Add(sbItem.name)
            itm.SubItems.Add(sbItem.lxsj)
            zpzs = zpzstj(sbItem.name)
            spzs = spzstj(sbItem.name)
            zzs = zpzs + spzs
            itm.SubItems.Add(zpzs)
            itm.SubItems.Add(spzs)
            itm.SubItems.Add(zzs)
            ListView1.Items.Add(itm)
            'lxsj
            Dim xc As Integer = DateDiff(DateInterval.Minute, CDate(sbItem.lxsj), Now)
            If xc > 2 Then
                itm.ForeColor = Color.Black '设置字体颜色
            Else
                itm.ForeColor = Color.Green '设置字体颜色
            End If
        Next
        ' A saved index is reapplied; before the first selection it is -1 and nothing is selected.
        If selectedIndex >= 0 Then
            ' 设置新的选中项
            SelectListViewItem(selectedIndex)
        End If
    End Sub
    Private Sub SelectListViewItem(index As Integer)
        ' Out of range happens when the list has shrunk. For example, index 2 was saved, then a
        ' device was deleted and only rows 0 and 1 remain.
        If index >= 0 And index < ListView1.Items.Count Then
            ListView1.SelectedItems.Clear()
            ListView1.Items(index).Selected = True
            ListView1.Items(index).EnsureVisible() ' 确保选中的项可见
            ListView1.Items(index).Focused = True
        Else
            ' The index is dropped, so a later refresh does not wait on this message again.
            selectedIndex = -1
            MessageBox.Show(Global_language.language.GetString("form_a12"))
        End If
    End Sub


    Private Sub ToolStripButton1_Click(sender As Object, e As EventArgs) Handles ToolStripButton1.Click
        rwm.Show()
    End Sub

    Private Sub ToolStripButton4_Click(sender As Object, e As EventArgs)

    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Dim Files As New FolderBrowserDialog
        Files.Description = Global_language.language.GetString("form_a13")
        If Files.ShowDialog() = Windows.Forms.DialogResult.OK Then '选择保存文件的文件夹
            setml(Files.SelectedPath)
            ' currentDirectory is read after setml returns, so the label shows the folder as setml
            ' left it.
            Label1.Text = Global_language.language.GetString("form_a14") & ":" & currentDirectory
        End If


    End Sub

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        System.Diagnostics.Process.Start("explorer.exe", currentDirectory)
    End Sub

    Private Sub ToolStripButton4_Click_1(sender As Object, e As EventArgs) Handles ToolStripButton4.Click
        mc.Show()
    End Sub

    Private Sub NotifyIcon1_MouseDoubleClick(sender As Object, e As MouseEventArgs) Handles NotifyIcon1.MouseDoubleClick
        Me.WindowState = FormWindowState.Normal
        Me.Show()
        setLocation()
    End Sub
    ''' <summary>
    ''' Places the form at the bottom-right of the primary monitor, 10 px from the right and 40 px
    ''' from the bottom. An 800x600 form on a 1920x1080 screen lands at Left 1110, Top 440. Negative
    ''' results are clamped to 0, so a form larger than the screen starts at its top-left corner.
    ''' </summary>
    Private Sub setLocation()
        Dim screenSize As Size = SystemInformation.PrimaryMonitorSize
        Dim distanceX As Integer = screenSize.Width - Me.Width - 10
        Dim distanceY As Integer = screenSize.Height - Me.Height - 40
        If distanceY < 0 Then
            distanceY = 0
        End If
        If distanceX < 0 Then
            distanceX = 0
        End If
        Me.Top = distanceY
        Me.Left = distanceX
    End Sub

    Private Sub ListView1_MouseDoubleClick(sender As Object, e As MouseEventArgs) Handles ListView1.MouseDoubleClick
        ' Errors from a bad date or count value in lvwTx_load are shown in a message box instead
        ' of leaving the handler.
        Try
            ' 确保选中了行项
            If ListView1.SelectedItems.Count > 0 Then
                ' 获取第一个选中的项
                Dim selectedItem As ListViewItem = ListView1.SelectedItems(0)
                Dim wym As String = selectedItem.SubItems(0).Text
                lvwTx_load(wym)
            Else
                lvwTx_load("")
            End If

        Catch ex As Exception
            MessageBox.Show("error" & vbCrLf & ex.Message)
        End Try
    End Sub

    Private Sub ToolStripButton2_Click(sender As Object, e As EventArgs) Handles ToolStripButton2.Click
        yjfk.Show()
    End Sub

    Function hqip() As String
        Dim hostName As String = Dns.GetHostName()
        Dim hostEntry As IPHostEntry = Dns.GetHostEntry(hostName)

        For Each ipAddress As IPAddress In hostEntry.AddressList
            If ipAddress.AddressFamily = System.Net.Sockets.AddressFamily.InterNetwork Then
                If ipAddress.AddressFamily = System.Net.Sockets.AddressFamily.InterNetwork Then
                    If IsPrivateIPAddress(ipAddress) Then
                        If String.IsNullOrEmpty(wdip) Then
                            wdip = ipAddress.ToString
                        Else
                            If String.IsNullOrEmpty(wdip1) Then
                                wdip1 = ipAddress.ToString
                            Else
                                If String.IsNullOrEmpty(wdip2) Then
                                    wdip2 = ipAddress.ToString
                                Else
                                    Return ipAddress.ToString
                                End If
                            End If
                        End If
                    Else

                    End If

                End If


            End If
        Next
        Console.ReadLine()
        Return ""
    End Function

    Function IsPrivateIPAddress(ipAddress As IPAddress) As Boolean
        Dim addressBytes As Byte() = ipAddress.GetAddressBytes()

        ' Check for Class A private address (10.0.0.0 - 10.255.255.255)
        If addressBytes(0) = 10 Then
            Return True
        End If

        ' Check for Class B private address (172.16.0.0 - 172.31.255.255)
        If addressBytes(0) = 172 AndAlso addressBytes(1) >= 16 AndAlso addressBytes(1) <= 31 Then
            Return True
        End If

        ' Check for Class C private address (192.168.0.0 - 192.168.255.255)
        If addressBytes(0) = 192 AndAlso addressBytes(1) = 168 Then
            Return True
        End If

        ' If none of the above conditions match, it's not a private address
        Return False
    End Function


    Private Sub ToolStripButton5_Click(sender As Object, e As EventArgs) Handles ToolStripButton5.Click
        Dim wym As String
        ' 确保选中了行项
        If ListView1.SelectedItems.Count > 0 Then
            ' Each selected device is confirmed separately, deleted through its image key (the
            ' wym), and then the list is rebuilt.
            For Each item As ListViewItem In ListView1.SelectedItems
                wym = item.SubItems(0).Text
                '询问是否删除
                Dim sg As String = Global_language.language.GetString("listfj_str12") & "手机：" & item.SubItems(1).Text
                If MsgBox(sg, MsgBoxStyle.Question + MsgBoxStyle.OkCancel, Global_language.language.GetString("frmdef_str2")) = MsgBoxResult.Ok Then
                    delsb(item.ImageKey)
                    '刷新lvw
                    list_load()
                Else

                End If
            Next
        Else
            MessageBox.Show(Global_language.language.GetString("listfj_str3"))
        End If
    End Sub

    ''' <summary>
    ''' Counts files in directoryPath and all its subfolders whose lowercased extension is in the
    ''' list. ".JPG" matches ".jpg", and the "" entry in the image list makes files without an
    ''' extension count as images. An UnauthorizedAccessException ends the work in that folder but
    ''' keeps its count so far, and the parent folder carries on. Other exceptions, such as a
    ''' missing folder, reach the caller.
    ''' </summary>
    Function GetFileCount(ByVal directoryPath As String, ByVal extensions As String()) As Integer
        Dim fileCount As Integer = 0
        Dim dirCount As Integer = 0

        Dim countdir As Integer = 0
        Try
            ' 获取该目录下的图片文件数量
            Dim files As String() = Directory.GetFiles(directoryPath)
            For Each file As String In files
                If extensions.Contains(IO.Path.GetExtension(file).ToLower) Then
                    fileCount += 1
                    countdir += 1
                End If
            Next

            ' 递归获取子目录的图片文件数量
            Dim subdirectories As String() = Directory.GetDirectories(directoryPath)
            For Each subdirectory As String In subdirectories
                fileCount += GetFileCount(subdirectory, extensions)
                dirCount += 1
            Next
        Catch ex As UnauthorizedAccessException
            Console.WriteLine("error: " & directoryPath)
        End Try

        Return fileCount
    End Function
    '查询全部图片
    Private Function zstj() As Long
        ' 指定目录路径
        Dim directoryPath As String = currentDirectory
        Console.WriteLine("路径: " & directoryPath)

        ' Uses the whole backup folder unless a device row is selected. In that case the count is
        ' narrowed to the subfolder that getname returns for its wym. The folder is walked twice,
        ' once for images and once for videos.
        Dim selectedItem As ListViewItem
        Dim wym As String
        ' 确保选中了行项
        If ListView1.SelectedItems.Count > 0 Then
            ' 获取第一个选中的项
            selectedItem = ListView1.SelectedItems(0)
            wym = selectedItem.SubItems(0).Text
            If Not String.IsNullOrEmpty(wym) Then
                directoryPath = IO.Path.Combine(directoryPath, getname(wym))
            End If
        End If
        ' 定义要获取的图片文件的扩展名
        Dim imageExtensions As String() = {".jpg", ".jpeg", ".png", ".bmp", ".gif", ".tiff", ".webp", ""}
        ' 定义要获取的视频文件的扩展名
        Dim videoExtensions As String() = {".mp4", ".avi", ".mov", ".wmv", ".mkv"}

        ' 获取指定目录及子目录下的图片文件数量
        Dim imageFileCount As Integer = GetFileCount(directoryPath, imageExtensions)
        Dim videoFileCount As Integer = GetFileCount(directoryPath, videoExtensions)

        Console.WriteLine(Global_language.language.GetString("form_a15") & ": " & imageFileCount)
        Console.WriteLine(Global_language.language.GetString("form_a16") & ": " & videoFileCount)
        Console.WriteLine(Global_language.language.GetString("form_a17") & ": " & imageFileCount + videoFileCount)
        ' form_a18 receives the image, video and total counts as format arguments 0, 1 and 2.
        Dim sg As String = String.Format(Global_language.language.GetString("form_a18"), imageFileCount, videoFileCount, imageFileCount + videoFileCount)
        ToolStripStatusLabel1.Text = sg

    End Function
    ''' <summary>
    ''' Photo count for one device folder, currentDirectory combined with the device name. jcml is
    ''' called on the path before counting.
    ''' </summary>
    Private Function zpzstj(sjml As String) As Long
        ' 指定目录路径
        Dim directoryPath As String = IO.Path.Combine(currentDirectory, sjml)
        clsDb.jcml(directoryPath)
        Console.WriteLine("路径: " & directoryPath)

        ' 定义要获取的图片文件的扩展名
        Dim imageExtensions As String() = {".jpg", ".jpeg", ".png", ".bmp", ".gif", ".tiff", ".webp", ""}

        ' 获取指定目录及子目录下的图片文件数量
        Dim imageFileCount As Integer = GetFileCount(directoryPath, imageExtensions)

        Console.WriteLine("图片数量: " & imageFileCount)
        Return imageFileCount
    End Function
    ''' <summary>
    ''' Video count for one device folder, built the same way as in zpzstj.
    ''' </summary>
    Private Function spzstj(sjml As String) As Long
        ' 指定目录路径
        Dim directoryPath As String = IO.Path.Combine(currentDirectory, sjml)
        Console.WriteLine("路径: " & directoryPath)
        clsDb.jcml(directoryPath)
        ' 定义要获取的视频文件的扩展名
        Dim videoExtensions As String() = {".mp4", ".avi", ".mov", ".wmv", ".mkv"}
        ' 获取指定目录及子目录下的视频文件数量
        Dim videoFileCount As Integer = GetFileCount(directoryPath, videoExtensions)
        Console.WriteLine("视频数量: " & videoFileCount)
        Return videoFileCount
    End Function

    Private Sub ListView1_MouseDown(sender As Object, e As MouseEventArgs) Handles ListView1.MouseDown

    End Sub

    Private Sub ListView1_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ListView1.SelectedIndexChanged

    End Sub

    Private Sub ToolStripButton6_Click(sender As Object, e As EventArgs) Handles ToolStripButton6.Click
        lvwTx_load("")
    End Sub

    ''' <summary>
    ''' Each tick clears Label2 once datesj is more than three minutes old. It shows the fz image
    ''' while dhtime is at most 30 seconds old and the _0 image after that. For example, dhtime 10 s
    ''' ago gives dhxc = 10, so fz is shown.
    ''' </summary>
    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
        Dim xc As Integer = DateDiff(DateInterval.Minute, datesj, Now)
        If xc > 3 Then
            Label2.Text = ""
        End If

        '批量删除文件的倒计时
        Dim dhxc As Integer = DateDiff(DateInterval.Second, dhtime, Now)
        If dhxc > 30 Then
            fzsj(False)
        Else
            fzsj(True)
        End If
    End Sub

    Private Sub ToolStripButton7_Click(sender As Object, e As EventArgs) Handles ToolStripButton7.Click
        If MsgBox(Global_language.language.GetString("form_a19"), MsgBoxStyle.Question + MsgBoxStyle.OkCancel, Global_language.language.GetString("frmdef_str2")) = MsgBoxResult.Ok Then
            ' FormClosing turns the user's close into hiding, so exit goes through Environment.Exit. The tray
            ' icon is disposed first so it does not stay in the notification area.
            NotifyIcon1.Dispose()
            Environment.Exit(0)
        Else

        End If


    End Sub
    ''' <summary>
    ''' Disposes the tray icon on the UI thread. FormClosing calls it when something other than the
    ''' user closes the form.
    ''' </summary>
    Sub formclose()
        If Me.InvokeRequired Then
            Me.Invoke(New Action(AddressOf formclose_zx))

        Else
            formclose_zx()

        End If
    End Sub

    Sub formclose_zx()
        NotifyIcon1.Dispose()
    End Sub

    ''' <summary>
    ''' True shows the fz resource and False shows the _0 resource. When called from another thread
    ''' the change goes through Invoke.
    ''' </summary>
    Sub fzsj(xx As Boolean)
        If Me.InvokeRequired Then
            If xx Then
                Me.Invoke(New Action(AddressOf fzsjxx1))
            Else
                Me.Invoke(New Action(AddressOf fzsjxx2))
            End If

        Else
            If xx Then
                fzsjxx1()
            Else
                fzsjxx2()
            End If

        End If
    End Sub
    Sub fzsjxx1()
        PictureBox1.Image = My.Resources.fz
    End Sub
    Sub fzsjxx2()
        PictureBox1.Image = My.Resources._0
    End Sub
    Dim ysbz As Integer = 1
    ''' <summary>
    ''' Each paint flips ysbz, so paints alternate between white and green. Because ysbz starts at
    ''' 1, the first paint is white. Each paint draws three 10x10 dots at x = 0, 20 and 40.
    ''' </summary>
    Private Sub Panel1_Paint(sender As Object, e As PaintEventArgs)
        Dim color1 As SolidBrush
        If ysbz = 0 Then
            ysbz = 1
            color1 = New SolidBrush(Color.Green)
        Else
            ysbz = 0
            color1 = New SolidBrush(Color.White)

        End If

        Dim width As Integer = 10
        Dim height As Integer = 10
        Dim x1 As Integer = 0
        Dim y1 As Integer = 0
        Dim x2 As Integer = 20
        Dim y2 As Integer = 0
        Dim x3 As Integer = 40
        Dim y3 As Integer = 0
        e.Graphics.FillEllipse(color1, x1, y1, width, height)
        e.Graphics.FillEllipse(color1, x2, y2, width, height)
        e.Graphics.FillEllipse(color1, x3, y3, width, height)
    End Sub

    ''' <summary>
    ''' Loads the localized tooltips and captions. Form1_Load calls it after Global_language.csh.
    ''' </summary>
    Private Sub csh()
        ToolStripButton1.ToolTipText = Global_language.language.GetString("form_a20")
        ToolStripButton5.ToolTipText = Global_language.language.GetString("form_a21")
        ToolStripButton2.ToolTipText = Global_language.language.GetString("form_a22")
        ToolStripButton6.ToolTipText = Global_language.language.GetString("form_a23")
        ToolStripButton4.ToolTipText = Global_language.language.GetString("form_a24")
        ToolStripButton3.ToolTipText = Global_language.language.GetString("form_a25")
        ToolStripButton7.ToolTipText = Global_language.language.GetString("form_a26")
        ToolStripButton8.ToolTipText = Global_language.language.GetString("AboutBox1_str9")
        Button1.Text = Global_language.language.GetString("form_a27")
        Button2.Text = Global_language.language.GetString("form_a28")

    End Sub

    Private Sub ToolStripButton8_Click(sender As Object, e As EventArgs) Handles ToolStripButton8.Click
        Dim aboutbox As New AboutBox1()
        aboutbox.ShowDialog(Me)
        aboutbox.Dispose()
    End Sub

    Private Sub ToolStripButton3_Click(sender As Object, e As EventArgs) Handles ToolStripButton3.Click
        ' A closed help form is disposed, so a new one is built. Otherwise the same instance is
        ' shown again.
        If help Is Nothing OrElse help.IsDisposed Then
            help = New help()
            help.Show()
        Else
            help.Show()
        End If
    End Sub

    ' Starts the registration server on GlobalPort.Port and the announcement on the private networks.
    Private Sub openserver()
        ' These threads are created with IsBackground left false. As foreground threads, they keep
        ' the process alive after the window closes.
        Dim serverThread As New Thread(AddressOf Tasks_server.Server)
        serverThread.Start()
        Dim gb As New udpserver_TasksClass
        gb.message = GlobalPort.pass
        gb.userwym = GlobalPort.sbwym
        Dim gbThread As New Thread(AddressOf gb.gb)
        gbThread.Start()
    End Sub
End Class
