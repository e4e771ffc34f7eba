Imports System.Drawing.Imaging

''' <summary>
''' Albumbackup and the phone stand-in, each in a network namespace of the project's own (stubs/netns.sh), as
''' two devices on a LAN. Needs root, as in CI.
''' </summary>
Public Class PairingTests
    ''' <summary>
    ''' Each run nests its folders under a unique run name in the temp folder, so separate runs do
    ''' not share files.
    ''' </summary>
    Private Function Folder(ByVal ParamArray parts() As String) As String
        Return Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), String.Join(Path.DirectorySeparatorChar, parts))).FullName
    End Function

    Private Function Phone(ByVal folder As String, ByVal args As String) As String
        ' The phone runs inside the abphone namespace and gets 150 seconds before it is killed.
        Return WaitFor(Start(Path.Combine(Output, "phone.exe"), "10.77.0.1 7070 7071 " & args, folder, netns:="abphone"), 150)
    End Function

    <Fact>
    Public Sub PhonePairsBacksUpAndFetches()
        ' Taking the namespaces down first gives "up" a clean start, even after an aborted run.
        Namespaces("down")
        Namespaces("up")
        Dim run As String = "pairing-" & Guid.NewGuid.ToString("N")
        Dim pc As String = ProgramCopy(run)
        Dim phoneDir As String = Folder(run, "phone")
        Dim album As String = Folder(run, "phone", "Camera")
        Using picture As New Bitmap(64, 48)
            picture.Save(Path.Combine(album, "IMG_0001.jpg"), ImageFormat.Jpeg)
            picture.Save(Path.Combine(album, "IMG_0002.jpg"), ImageFormat.Jpeg)
        End Using
        ' 7,500,000 bytes from seed 2, so the video is large but the same on every run.
        Dim video(7499999) As Byte
        Call New Random(2).NextBytes(video)
        File.WriteAllBytes(Path.Combine(album, "VID_0001.mp4"), video)

        ' After backing up, this run also asks for Pixel/Camera/IMG_0001.jpg. The assert on
        ' "fetched" checks that copy.
        Dim phoneRun As Process = Start(Path.Combine(Output, "phone.exe"), "10.77.0.1 7070 7071 Pixel """" """ & album & """ Pixel/Camera/IMG_0001.jpg", phoneDir, netns:="abphone")
        ' The PC runs from its own program copy in the abpc namespace, with TZDIR set to the
        ' project's zoneinfo stubs.
        Dim program As Process = Start(Path.Combine(pc, "Albumbackup.exe"), "", pc, New Dictionary(Of String, String) From {{"TZDIR", Path.Combine(Root, "stubs", "zoneinfo")}}, "abpc")
        Try
            Dim said As String = WaitFor(phoneRun, 150)
            Assert.Contains("announcement from 10.77.0.1", said)
            Assert.Contains("answered, code valid", said)
            For Each file As String In Directory.GetFiles(album)
                ' The PC files each backup under file, then the phone name, then the album folder
                ' name.
                Assert.Equal(IO.File.ReadAllBytes(file), IO.File.ReadAllBytes(Path.Combine(pc, "file", "Pixel", "Camera", Path.GetFileName(file))))
            Next
            Assert.Equal(IO.File.ReadAllBytes(Path.Combine(album, "IMG_0001.jpg")), IO.File.ReadAllBytes(Path.Combine(phoneDir, "fetched", "IMG_0001.jpg")))
            ' The test reads the copy's own database directly after the run.
            clsDb.ConnectionString = "Data Source=" & Path.Combine(pc, "System.red.dll") & ";New=False;Version=3"
            Assert.Equal("10.77.0.2", clsDb.ExecuteScalar("select ip from sblist where name='Pixel'"))
            ' Two photos and one video were sent, so the history row holds 2,1.
            Assert.Equal("2,1", clsDb.ExecuteScalar("select zpsl || ',' || spsl from sblist_xx"))

            ' On the second run with the same album the PC's requests are checked again, this time
            ' by their leading numbers.
            said = Phone(phoneDir, "Pixel """" """ & album & """")
            Assert.Contains("PC asks: 5,IMG_0001,IMG_0001.jpg", said)
            Assert.Contains("PC asks: 5,VID_0001,VID_0001.mp4", said)
            Assert.DoesNotContain("PC asks: 1,", said)
            Assert.DoesNotContain("PC asks: 2,", said)

            ' A wrong name and code get no answer to the registration, and the device count stays
            ' at one.
            Assert.Contains("the PC did not answer the registration", Phone(phoneDir, "Intruder wrong """ & album & """"))
            Assert.Equal(1L, clsDb.ExecuteScalar("select count(*) from sblist"))
        Finally
            program.Kill()
            Namespaces("down")
        End Try
    End Sub
End Class
