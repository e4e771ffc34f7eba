Public Class FeedbackTests
    <Fact>
    Public Sub Submit_AnswersEmptyText_BadEmail_AndSends()
        FreshDatabase()
        Using service As New Service("1"), boxes As New MessageBoxes
            service.UseAsProxy()
            Dim window As New yjfk
            window.Show()
            window.Button1.PerformClick()
            window.TextBox1.Text = "The video did not arrive"
            window.TextBox2.Text = "me.example.com"
            window.Button1.PerformClick()
            window.TextBox2.Text = "me@example.com"
            window.Button1.PerformClick()

            Assert.Equal({"Please write your feedback.", "Please enter a valid e-mail address.", "Your feedback has been sent. Thank you!"}, boxes.Texts)
            Assert.False(window.Visible)
            Assert.Contains("nn=The video did not arrive EMAIL:me@example.com", File.ReadAllText(Path.Combine(service.Store, "1", "feedback.txt")))
        End Using
    End Sub

    <Fact>
    Public Sub WithTheLogOption_TheLogIsUploadedUnderTheFeedbacksNumber()
        FreshDatabase()
        Using service As New Service("1")
            service.UseAsProxy()
            ' writelog is switched on only while the one log line is written, and off again before
            ' the upload.
            GlobalPort.writelog = 1
            log_open()
            clsDb.log_sc("phone Pixel connected")
            GlobalPort.writelog = 0

            Assert.Equal("Your feedback has been sent. Thank you!", clsDb.UpLoad_Yjfk("with log", "1"))
            Assert.Contains("lx=1", File.ReadAllText(Path.Combine(service.Store, "1", "feedback.txt")))
            Assert.Contains("yjid=1", File.ReadAllText(Path.Combine(service.Store, "1", "upload.txt")))
            Assert.Contains("phone Pixel connected", File.ReadAllText(Path.Combine(service.Store, "1", "esys.dll")))
        End Using
    End Sub
End Class
