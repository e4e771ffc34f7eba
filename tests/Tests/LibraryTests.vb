Imports System.Threading.Tasks

Public Class LibraryTests
    ' Answers one request on a local listener with the reply given, and hands back the request's body.
    Private Function Serve(ByVal port As Integer, ByVal reply As Byte()) As Task(Of String)
        ' The listener is started before Serve returns, so the caller can send at once. GetContext
        ' then blocks on a worker task until the single request arrives.
        Dim listener As New HttpListener
        listener.Prefixes.Add("http://127.0.0.1:" & port & "/")
        listener.Start()
        Return Task.Run(Function()
                            Dim ctx As HttpListenerContext = listener.GetContext()
                            ' ISO-8859-1 turns each byte into one char, so binary file bytes
                            ' survive as chars 0 to 255.
                            Dim body As String = New StreamReader(ctx.Request.InputStream, Encoding.GetEncoding("iso-8859-1")).ReadToEnd()
                            ctx.Response.ContentLength64 = reply.Length
                            ctx.Response.OutputStream.Write(reply, 0, reply.Length)
                            ctx.Response.Close()
                            listener.Stop()
                            ' The content type comes first, then a line feed, so the caller can
                            ' find the boundary before the body.
                            Return ctx.Request.ContentType & vbLf & body
                        End Function)
    End Function

    <Fact>
    Public Sub MultiPartUpLoad_PostsFieldsAndFile_AndReturnsReply()
        Dim port As Integer = FreePort()
        Dim received As Task(Of String) = Serve(port, {49, 50, 51})
        Dim file As String = Path.GetTempFileName()
        IO.File.WriteAllBytes(file, {0, 255, 13, 10, 65})
        Dim up As New upload_dll.MultiPartUpLoad("http://127.0.0.1:" & port & "/F12300_JZ/phone_yjfk_file.aspx")
        up.WriteTextItem("zh", "alice")
        up.WriteTextItem2("mm", "secret")
        up.WriteTextItem3("yjid", "7")
        up.WriteFile("File1", file)

        Assert.Equal(New Byte() {49, 50, 51}, up.UpLoad())
        Dim request As String = received.Result
        ' The boundary runs from just after "boundary=" (9 characters) to the first line feed. In
        ' the body every delimiter is that boundary preceded by "--".
        Dim boundary As String = "--" & request.Substring(request.IndexOf("boundary=") + 9, request.IndexOf(vbLf) - request.IndexOf("boundary=") - 9)
        Dim parts As String() = request.Split(New String() {boundary}, StringSplitOptions.None)
        ' Splitting gives six parts: the empty text before the first delimiter, the four items,
        ' and the "--" plus CRLF left after the closing delimiter.
        Assert.Equal(6, parts.Length)
        Assert.Equal(vbCrLf & "Content-Disposition: form-data; name=""zh""" & vbCrLf & vbCrLf & "alice" & vbCrLf, parts(1))
        Assert.Contains("name=""mm""" & vbCrLf & vbCrLf & "secret" & vbCrLf, parts(2))
        Assert.Contains("name=""yjid""" & vbCrLf & vbCrLf & "7" & vbCrLf, parts(3))
        ' The file's bytes 0, 255, CR, LF and 65 are expected verbatim after the part headers,
        ' followed by the part's closing CRLF.
        Assert.EndsWith(vbCrLf & vbCrLf & ChrW(0) & ChrW(255) & vbCrLf & "A" & vbCrLf, parts(4))
        Assert.Equal("--" & vbCrLf, parts(5))
    End Sub

    <Fact>
    Public Sub DownFile_SavesWithProgress_AndGivesTheErrorOtherwise()
        Dim port As Integer = FreePort()
        Dim content(4999) As Byte
        ' Seed 1 makes the 5000 bytes the same on every run.
        Call New Random(1).NextBytes(content)
        Serve(port, content)
        Dim target As String = Path.GetTempFileName()
        Dim bar As New ProgressBar

        Assert.Equal("1", downfile.update.DownFile("http://127.0.0.1:" & port & "/soft_update/Albumbackup.exe", target, bar))
        Assert.Equal(content, File.ReadAllBytes(target))
        ' The progress bar's maximum is the file size, and its value reaches it when the download
        ' completes.
        Assert.Equal(5000, bar.Maximum)
        Assert.Equal(bar.Maximum, bar.Value)

        ' No listener is on a newly freed port, so the request fails and DownFile returns the
        ' exception's text.
        Dim failed As String = downfile.update.DownFile("http://127.0.0.1:" & FreePort() & "/soft_update/Albumbackup.exe", target, bar)
        Assert.StartsWith("System.Net.WebException", failed)
    End Sub
End Class
