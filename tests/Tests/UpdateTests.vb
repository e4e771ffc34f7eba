''' <summary>
''' Tests the update check from two sides: TasksClass_up.CheckAndUpdate run in process with message
''' boxes captured, and the updater's Form1 run as a separate UpdaterHost process whose printed
''' WINDOW and MESSAGE lines are asserted on. Each Service is built with the version it answers and,
''' optionally, a file to serve, and is reached through an http_proxy setting. Every host run gets
''' its own new temp folder, so files from one run cannot affect another.
''' </summary>
Public Class UpdateTests
    ' Runs the updater's own Form1 through UpdaterHost in a new folder, as Albumbackup starts it.
    Private Function Updater(ByVal proxy As String, ByVal args As String, ByVal folder As String) As String
        ' The proxy goes in through the environment so that the host's web requests reach the test
        ' Service.
        Dim env As New Dictionary(Of String, String) From {{"http_proxy", proxy}}
        Return WaitFor(Start(Path.Combine(Output, "UpdaterHost.exe"), args, folder, env), 60)
    End Function

    Private Function NewFolder() As String
        Return Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "update-" & Guid.NewGuid.ToString("N"))).FullName
    End Function

    <Fact>
    Public Sub CheckAtStart_OffersANewerVersion()
        FreshDatabase()
        GlobalVariables.jsbmc = "BackupAlbum"
        ' Answering No declines each offer, so the check only records its prompt text.
        Using service As New Service("5"), boxes As New MessageBoxes With {.Answer = DialogResult.No}
            service.UseAsProxy()
            ' With myVer "1" against "5" the offer appears, but with "5" against "5" it must not,
            ' so Texts holds exactly one entry.
            Dim check As New TasksClass_up With {.myVer = "1"}
            check.CheckAndUpdate()
            check.myVer = "5"
            check.CheckAndUpdate()
            Assert.Equal({"BackupAlbum有新的版本是否现在就升级？"}, boxes.Texts)
        End Using
    End Sub

    <Fact>
    Public Sub UpdaterCheck_WaitsForANewerVersion_AndOtherwiseSaysWhy()
        ' An equal version and the unparsable "v2" each lead to a different refusal message.
        Using newer As New Service("5"), same As New Service("1"), bad As New Service("v2")
            Dim said As String = Updater(newer.Proxy, "1", NewFolder())
            Assert.Contains("WINDOW Update", said)
            Assert.DoesNotContain("MESSAGE", said)
            Assert.Contains("MESSAGE You already have the latest version.", Updater(same.Proxy, "1", NewFolder()))
            Assert.Contains("MESSAGE The update service gave an invalid answer.", Updater(bad.Proxy, "1", NewFolder()))
            ' FreePort gives a port with nothing listening, so the connection fails.
            Assert.Contains("MESSAGE Cannot reach the update service: System.Net.WebException", Updater("http://127.0.0.1:" & FreePort(), "1", NewFolder()))
        End Using
    End Sub

    <Fact>
    Public Sub Upgrade_ReplacesAlbumbackup_OrLeavesNoPartialFile()
        Dim folder As String = NewFolder()
        File.WriteAllText(Path.Combine(folder, "Albumbackup.exe"), "old")
        ' UpdaterHost ends at once when started without arguments, so it stands for the new Albumbackup.exe.
        Using service As New Service("5", Path.Combine(Output, "UpdaterHost.exe"))
            Assert.Contains("MESSAGE The update is installed.", Updater(service.Proxy, "1 upgrade", folder))
        End Using
        Assert.Equal(File.ReadAllBytes(Path.Combine(Output, "UpdaterHost.exe")), File.ReadAllBytes(Path.Combine(folder, "Albumbackup.exe")))

        folder = NewFolder()
        Using service As New Service("5", Path.Combine(folder, "missing.exe"))
            Assert.Contains("MESSAGE Could not download the new version; please try again later.", Updater(service.Proxy, "1 upgrade", folder))
        End Using
        ' This folder never held Albumbackup.exe, so an empty folder shows the failed download
        ' left nothing behind.
        Assert.Empty(Directory.GetFiles(folder))
    End Sub
End Class
