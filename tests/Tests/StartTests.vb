''' <summary>
''' Albumbackup started through its own Main by AlbumbackupHost, in the namespace abpc because it announces
''' itself on its private networks (needs root). The runtime is copied under the host's name, so that the
''' single-copy check sees a copy already running, as the README's start does with Albumbackup.
''' </summary>
Public Class StartTests
    <Fact>
    Public Sub StartsInTheTray_RefusesASecondCopy_HidesOnClose_OpensTheFolder_AndExits()
        Namespaces("down")
        Namespaces("up")
        Dim pc As String = ProgramCopy("start")
        clsDb.ConnectionString = "Data Source=" & Path.Combine(pc, "System.red.dll") & ";New=False;Version=3"
        xt_sql("insert into sblist(name,wym,zcsj,lxsj,ip,port) values('Pixel','w1','2026-12-01 10:00:00','2026-12-01 10:00:00','10.77.0.2','7000')")
        xt_sql("insert into sblist_xx(wym,sj,zpsl,spsl) values('w1','2026-12-01 10:00:00',120,8)")
        Dim runtime As String = Path.Combine(pc, "AlbumbackupHost")
        Process.Start("cp", "/usr/bin/mono-sgen """ & runtime & """").WaitForExit()
        Dim env As New Dictionary(Of String, String) From {{"TZDIR", Path.Combine(Root, "stubs", "zoneinfo")}, {"http_proxy", "http://127.0.0.1:" & FreePort()},
                                                         {"PATH", Path.Combine(Root, "stubs") & Path.PathSeparator & Environment.GetEnvironmentVariable("PATH")}}
        Dim host As String = Path.Combine(pc, "AlbumbackupHost.exe")
        Dim first As Process = Start(host, "", pc, env, "abpc", runtime)
        Try
            Dim report As New List(Of String)
            Do
                report.Add(first.StandardOutput.ReadLine())
            Loop Until report.Last Is Nothing OrElse report.Last.StartsWith("SHOWN")
            ' The explorer.exe stand-in lists the backup folder in a window titled with it.
            Dim folder As Process = Nothing
            For i As Integer = 1 To 50
                folder = Process.GetProcessesByName("xmessage").FirstOrDefault(Function(p) File.ReadAllText("/proc/" & p.Id & "/cmdline").Contains(Path.Combine(pc, "file")))
                If folder IsNot Nothing Then Exit For
                Threading.Thread.Sleep(100)
            Next
            Assert.NotNull(folder)
            folder.Kill()
            Dim second As String = WaitFor(Start(host, "", pc, env, "abpc", runtime), 60)
            File.WriteAllText(Path.Combine(pc, "exit"), "")
            Dim last As String = WaitFor(first, 60)

            Assert.Contains("TITLE BackupAlbum -  " & Environment.MachineName, report)
            Assert.Contains("TRAY BackupAlbum1.001 True True", report)
            Assert.Contains("FOLDER Backup folder:" & Path.Combine(pc, "file"), report)
            Assert.Contains("DEVICES w1,Pixel,2026-12-01 10:00:00,0,0,0", report)
            Assert.Contains("HISTORY w1,Pixel,2026-12-01,120,8,128", report)
            Assert.Contains("CLOSED False False", report)
            Assert.Contains("SHOWN True Normal 10 40", report)
            Assert.Contains("MESSAGE BackupAlbum is already running!", second)
            Assert.Contains("MESSAGE Do you want to exit?", last)
            Assert.Equal(0, first.ExitCode)
        Finally
            If Not first.HasExited Then first.Kill()
            Namespaces("down")
        End Try
    End Sub
End Class
