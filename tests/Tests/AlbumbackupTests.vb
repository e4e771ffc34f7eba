Imports ZXing

Public Class AlbumbackupTests
    <Fact>
    Public Sub A5_QrCode_DecodesToThePairingPayload()
        FreshDatabase()
        loadxt()
        Dim window As New rwm
        window.Show()
        Dim text As String = New BarcodeReader().Decode(CType(window.PictureBox1.Image, Bitmap)).Text
        window.Close()

        Dim ipv4 As String = String.Join(";", Dns.GetHostAddresses(Dns.GetHostName()).Where(Function(a) a.AddressFamily = Sockets.AddressFamily.InterNetwork))
        Assert.Equal(GlobalPort.sbwym & "," & GlobalPort.name & ",7070," & ipv4 & ",0", text)
    End Sub

    <Fact>
    Public Sub A6_ChosenFolder_AndFirstStartSettings_AreKeptForTheNextStart()
        Dim dir As String = FreshDatabase()
        loadxt()
        Dim code As String = GlobalPort.sbwym
        Assert.Equal(Environment.MachineName, GlobalPort.name)
        Assert.Equal(Path.GetFullPath("file"), GlobalPort.currentDirectory)
        Assert.True(Directory.Exists(GlobalPort.currentDirectory))

        setml(Path.Combine(dir, "photos"))
        GlobalPort.currentDirectory = Nothing
        GlobalPort.sbwym = Nothing
        loadxt()
        Assert.Equal(Path.Combine(dir, "photos"), GlobalPort.currentDirectory)
        Assert.True(Directory.Exists(GlobalPort.currentDirectory))
        Assert.Equal(code, GlobalPort.sbwym)
    End Sub

    <Fact>
    Public Sub A8_Rename_IsKeptAndShownInTheTitle()
        FreshDatabase()
        loadxt()
        Dim window As New mc
        window.Show()
        window.TextBox1.Text = "Study PC"
        window.Button1.PerformClick()

        Assert.Equal("BackupAlbum -  Study PC", Global.Albumbackup.My.MyProject.Forms.Form1.Text)
        GlobalPort.name = Nothing
        loadxt()
        Assert.Equal("Study PC", GlobalPort.name)
    End Sub

    <Fact>
    Public Sub A12_History_ShowsEachRowWithItsTotal_AndTheFolderCounts()
        Dim dir As String = FreshDatabase()
        loadxt()
        setml(dir)
        Directory.CreateDirectory(Path.Combine(dir, "Pixel", "Camera"))
        File.WriteAllText(Path.Combine(dir, "Pixel", "Camera", "a.jpg"), "")
        File.WriteAllText(Path.Combine(dir, "Pixel", "Camera", "b.mp4"), "")
        xt_sql("insert into sblist(name,wym,zcsj,lxsj,ip,port) values('Pixel','w1','2026-12-01 10:00:00','2026-12-01 10:00:00','10.77.0.2','7000')")
        xt_sql("insert into sblist_xx(wym,sj,zpsl,spsl) values('w1','2026-12-01 10:00:00',120,8)")
        Dim window As New Form1

        window.lvwTx_load("")
        Dim row As ListViewItem = window.lvwTx.Items(0)
        Assert.Equal({"w1", "Pixel", "2026-12-01", "120", "8", "128"}, row.SubItems.Cast(Of ListViewItem.ListViewSubItem).Select(Function(s) s.Text))
        Assert.Equal("Photos: 1  Videos: 1  Total: 2", window.ToolStripStatusLabel1.Text)
        window.lvwTx_load("other")
        Assert.Equal(0, window.lvwTx.Items.Count)
    End Sub

    <Fact>
    Public Sub A13_Delete_AsksForASelection_AndRemovesThePhone()
        FreshDatabase()
        loadxt()
        xt_sql("insert into sblist(name,wym,zcsj,lxsj,ip,port) values('Pixel','w1','2026-12-01 10:00:00','2026-12-01 10:00:00','10.77.0.2','7000')")
        Globalsblist.AddOrUpdateSb("Pixel", "w1", "2026-12-01 10:00:00", "", "", "2026-12-01 10:00:00", "10.77.0.2", "7000")
        GlobalVariables.AddOrUpdateHost_gb("Pixel", "10.77.0.2", 0, "w1", "7001")
        Dim window As New Form1
        Using boxes As New MessageBoxes
            window.ToolStripButton5.PerformClick()
            Assert.Equal({"Select the phone to delete first."}, boxes.Texts)
        End Using

        delsb("w1")
        Assert.False(issblist("w1"))
        Assert.Equal("", GlobalVariables.getwym("10.77.0.2"))
        Assert.Equal(0L, clsDb.ExecuteScalar("select count(*) from sblist"))
    End Sub
End Class
