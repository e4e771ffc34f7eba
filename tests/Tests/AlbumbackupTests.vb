Imports ZXing

Public Class AlbumbackupTests
    <Fact>
    Public Sub QrCode_DecodesToThePairingPayload()
        ' FreshDatabase points clsDb at a new copy of the database, and loadxt then fills the
        ' GlobalPort values that the window encodes.
        FreshDatabase()
        loadxt()
        Dim window As New rwm
        window.Show()
        ' ZXing reads the QR code straight from the Bitmap in PictureBox1, so the form only has to
        ' be shown, not painted on screen.
        Dim text As String = New BarcodeReader().Decode(CType(window.PictureBox1.Image, Bitmap)).Text
        window.Close()

        ' The expected address field joins every IPv4 address of this host with ";". With two
        ' addresses A and B, the whole payload reads code,name,7070,A;B,0.
        Dim ipv4 As String = String.Join(";", Dns.GetHostAddresses(Dns.GetHostName()).Where(Function(a) a.AddressFamily = Sockets.AddressFamily.InterNetwork))
        Assert.Equal(GlobalPort.sbwym & "," & GlobalPort.name & ",7070," & ipv4 & ",0", text)
    End Sub

    <Fact>
    Public Sub ChosenFolder_AndFirstStartSettings_AreKeptForTheNextStart()
        ' On a fresh database the first loadxt supplies the defaults: the machine name, and the
        ' "file" folder resolved against the current directory and created.
        Dim dir As String = FreshDatabase()
        loadxt()
        Dim code As String = GlobalPort.sbwym
        Assert.Equal(Environment.MachineName, GlobalPort.name)
        Assert.Equal(Path.GetFullPath("file"), GlobalPort.currentDirectory)
        Assert.True(Directory.Exists(GlobalPort.currentDirectory))

        setml(Path.Combine(dir, "photos"))
        ' Clearing these globals makes the second loadxt read them back from the database, so the
        ' asserts prove they were stored.
        GlobalPort.currentDirectory = Nothing
        GlobalPort.sbwym = Nothing
        loadxt()
        Assert.Equal(Path.Combine(dir, "photos"), GlobalPort.currentDirectory)
        Assert.True(Directory.Exists(GlobalPort.currentDirectory))
        ' The code must match the one from the first start, so a second start must not generate a
        ' new one.
        Assert.Equal(code, GlobalPort.sbwym)
    End Sub

    <Fact>
    Public Sub Rename_IsKeptAndShownInTheTitle()
        FreshDatabase()
        loadxt()
        Dim window As New mc
        window.Show()
        ' The click saves the name typed here. The title is then read from the default Form1
        ' instance, not from this window.
        window.TextBox1.Text = "Study PC"
        window.Button1.PerformClick()

        ' The two spaces after the dash are part of the expected title.
        Assert.Equal("BackupAlbum -  Study PC", Global.Albumbackup.My.MyProject.Forms.Form1.Text)
        ' Clearing the name before loadxt shows that it is read from the database and not left
        ' over in memory.
        GlobalPort.name = Nothing
        loadxt()
        Assert.Equal("Study PC", GlobalPort.name)
    End Sub

    <Fact>
    Public Sub History_ShowsEachRowWithItsTotal_AndTheFolderCounts()
        Dim dir As String = FreshDatabase()
        loadxt()
        setml(dir)
        ' One .jpg and one .mp4 under the chosen folder should be counted as one photo and one
        ' video in the status line.
        Directory.CreateDirectory(Path.Combine(dir, "Pixel", "Camera"))
        File.WriteAllText(Path.Combine(dir, "Pixel", "Camera", "a.jpg"), "")
        File.WriteAllText(Path.Combine(dir, "Pixel", "Camera", "b.mp4"), "")
        xt_sql("insert into sblist(name,wym,zcsj,lxsj,ip,port) values('Pixel','w1','2026-12-01 10:00:00','2026-12-01 10:00:00','10.77.0.2','7000')")
        xt_sql("insert into sblist_xx(wym,sj,zpsl,spsl) values('w1','2026-12-01 10:00:00',120,8)")
        Dim window As New Form1

        window.lvwTx_load("")
        Dim row As ListViewItem = window.lvwTx.Items(0)
        ' The last column is the sum of the two counts, 120 + 8 = 128. The date column keeps only
        ' the day part of the stored time.
        Assert.Equal({"w1", "Pixel", "2026-12-01", "120", "8", "128"}, row.SubItems.Cast(Of ListViewItem.ListViewSubItem).Select(Function(s) s.Text))
        Assert.Equal("Photos: 1  Videos: 1  Total: 2", window.ToolStripStatusLabel1.Text)
        ' A filter that matches no phone name leaves the list empty.
        window.lvwTx_load("other")
        Assert.Equal(0, window.lvwTx.Items.Count)
    End Sub

    <Fact>
    Public Sub Delete_AsksForASelection_AndRemovesThePhone()
        FreshDatabase()
        loadxt()
        xt_sql("insert into sblist(name,wym,zcsj,lxsj,ip,port) values('Pixel','w1','2026-12-01 10:00:00','2026-12-01 10:00:00','10.77.0.2','7000')")
        ' The phone is entered in the database, in Globalsblist and in the host list, so delsb
        ' must remove it from all three.
        Globalsblist.AddOrUpdateSb("Pixel", "w1", "2026-12-01 10:00:00", "", "", "2026-12-01 10:00:00", "10.77.0.2", "7000")
        GlobalVariables.AddOrUpdateHost_gb("Pixel", "10.77.0.2", 0, "w1", "7001")
        Dim window As New Form1
        Using boxes As New MessageBoxes
            ' Nothing is selected, so the click only asks for a selection.
            window.ToolStripButton5.PerformClick()
            Assert.Equal({"Select the phone to delete first."}, boxes.Texts)
        End Using

        delsb("w1")
        Assert.False(issblist("w1"))
        ' After the delete the host list no longer maps the phone's address to its code, and
        ' getwym gives "".
        Assert.Equal("", GlobalVariables.getwym("10.77.0.2"))
        Assert.Equal(0L, clsDb.ExecuteScalar("select count(*) from sblist"))

        ' Once the phone in the last row is deleted, the refresh that a registration makes shows no stale box.
        Globalsblist.AddOrUpdateSb("Pixel", "w1", "", "", "", "2026-12-01 10:00:00", "10.77.0.2", "7000")
        Globalsblist.AddOrUpdateSb("Galaxy", "w2", "", "", "", "2026-12-01 10:00:00", "10.77.0.3", "7000")
        ' The list keeps a selection only once its window handle exists.
        Dim handle As IntPtr = window.ListView1.Handle
        ' Galaxy is added last, so after list() it is in row 1, the last row.
        window.list()
        window.ListView1.Items(1).Selected = True
        Using boxes As New MessageBoxes
            ' MessageBoxes answers every box with its default OK, so the deletion is confirmed.
            ' Its texts show the order in which the boxes appeared.
            window.ToolStripButton5.PerformClick()
            window.list()
            Assert.Equal({"Delete this device? 手机：Galaxy", "The selected device no longer exists."}, boxes.Texts)
        End Using
        Assert.False(issblist("w2"))
    End Sub

    <Fact>
    Public Sub APhoneOnNoneOfThePCsNetworks_GetsNoAnswer()
        FreshDatabase()
        loadxt()
        ' Port 0 lets the system pick a free port, which is then registered as the phone's port.
        Dim phone As New Sockets.TcpListener(IPAddress.Loopback, 0)
        phone.Start()
        Globalsblist.AddOrUpdateSb("Pixel", "w1", "", "", "", "2026-12-01 10:00:00", "127.0.0.1", CType(phone.LocalEndpoint, IPEndPoint).Port.ToString)
        GlobalVariables.AddOrUpdateHost_gb("Pixel", "127.0.0.1", 0, "w1", "7001")
        ' wdip is set to a network that the loopback phone is not on.
        GlobalPort.wdip = "10.77.0.1"
        Try
            TasksClass_fswj.fsxx("w1", "0", New Form1)
            Using registration As Sockets.TcpClient = phone.AcceptTcpClient()
                ' A Read that returns 0 means the PC closed the connection without sending a
                ' single byte.
                Assert.Equal(0, registration.GetStream().Read(New Byte(99) {}, 0, 100))
            End Using
        Finally
            ' wdip is shared global state, so it is reset even when an assert fails.
            GlobalPort.wdip = ""
            phone.Stop()
        End Try
    End Sub

    <Fact>
    Public Sub HelpOpensAnewOnceClosed_AboutIsADialog()
        FreshDatabase()
        Dim window As New Form1
        ' Single fails if the click opened no help window or more than one.
        window.ToolStripButton3.PerformClick()
        Dim first As Albumbackup.help = Application.OpenForms.OfType(Of Albumbackup.help).Single()
        Assert.True(first.Visible)
        first.Close()
        window.ToolStripButton3.PerformClick()
        Dim second As Albumbackup.help = Application.OpenForms.OfType(Of Albumbackup.help).Single()
        Assert.True(second.Visible)
        ' A different instance proves that a closed help window is not reused.
        Assert.NotSame(first, second)
        second.Close()

        Dim about As Form = Nothing
        Dim modal As Boolean = False
        ' The About box has no msgbox_text field, so nothing is answered and OnForm receives every
        ' visible form. Form1 here is never shown, so it is not passed.
        Using boxes As New MessageBoxes With {.OnForm = Sub(f)
                                                            about = f
                                                            modal = f.Modal
                                                            f.Close()
                                                        End Sub}
            ' PerformClick returns only after the About box closes, which the OnForm callback does
            ' on the timer.
            window.ToolStripButton8.PerformClick()
        End Using
        Assert.IsType(Of AboutBox1)(about)
        Assert.True(modal)
    End Sub

    <Fact>
    Public Sub Timer_ClearsTheStatusAfter3Minutes_AndShowsTheBusyPictureFor30Seconds()
        Dim window As New Form1
        ' Invoking OnTick through reflection runs the Tick handler at once, without waiting for
        ' the timer interval.
        Dim tick As Reflection.MethodInfo = GetType(Timer).GetMethod("OnTick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
        Dim picture As Func(Of Color) = Function() CType(window.PictureBox1.Image, Bitmap).GetPixel(8, 8)
        window.Label2.Text = "Pixel: receiving"
        ' The two ticks straddle each limit: 2 then 4 minutes for the status, and 20 then 40
        ' seconds for the picture.
        GlobalPort.datesj = Now.AddMinutes(-2)
        GlobalPort.dhtime = Now.AddSeconds(-20)
        tick.Invoke(window.Timer1, {EventArgs.Empty})
        Assert.Equal("Pixel: receiving", window.Label2.Text)
        ' A single pixel is compared instead of the Bitmap object, so the check does not depend on
        ' which instance the PictureBox holds.
        Assert.Equal(Albumbackup.My.Resources.fz.GetPixel(8, 8), picture())

        GlobalPort.datesj = Now.AddMinutes(-4)
        GlobalPort.dhtime = Now.AddSeconds(-40)
        tick.Invoke(window.Timer1, {EventArgs.Empty})
        Assert.Equal("", window.Label2.Text)
        Assert.Equal(Albumbackup.My.Resources._0.GetPixel(8, 8), picture())
    End Sub

    <Fact>
    Public Sub ImageRepair_OutsideTheFileFolder_KeepsTheImageInPlace()
        ' The picture sits in the fresh temporary folder, outside the program's "file" folder.
        Dim picture As String = Path.Combine(FreshDatabase(), "IMG_0001.jpg")
        Using image As New Bitmap(8, 8)
            image.Save(picture, Imaging.ImageFormat.Jpeg)
        End Using
        Using boxes As New MessageBoxes
            clsDb.cltp(picture)
            ' An empty list means cltp showed no message box for this file.
            Assert.Empty(boxes.Texts)
        End Using
        Assert.True(File.Exists(picture))
        Assert.False(File.Exists(Path.Combine(Path.GetDirectoryName(picture), "new_IMG_0001.jpg")))
    End Sub
End Class
