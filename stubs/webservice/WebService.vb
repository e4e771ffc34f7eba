' Stand-in for the program's web service, which cannot be reached here. The programs reach it through
' http_proxy=http://127.0.0.1:PORT, so it answers by path whatever host a request names:
'   POST …/albumbackup_CheckVer.asmx          SOAP 1.1 Check_Ver: the latest version it was started with
'   GET  /soft_update/Albumbackup.exe          the new Albumbackup.exe it was given, with its Content-Length
'   POST /F12300_JZ/phone_yjfk.aspx            a feedback (zh, mm, nn, lx in gb2312): kept, its new number answered
'   POST /F12300_JZ/phone_yjfk_file.aspx       a multipart upload (zh, mm, yjid, File1): kept under that number
' Usage: mono webservice.exe PORT VERSION NEW_EXE STORE_FOLDER
Imports System
Imports System.IO
Imports System.Net
Imports System.Text
Imports System.Web

Module WebService
    Dim version As String
    Dim newExe As String
    Dim store As String
    ReadOnly gb2312 As Encoding = Encoding.GetEncoding("gb2312")
    ReadOnly latin1 As Encoding = Encoding.GetEncoding("iso-8859-1")

    Sub Main(ByVal args() As String)
        version = args(1)
        newExe = args(2)
        store = args(3)
        Directory.CreateDirectory(store)
        Dim listener As New HttpListener
        listener.Prefixes.Add("http://*:" & args(0) & "/")
        listener.Start()
        Console.WriteLine("web service stand-in on port " & args(0))
        Do
            Dim ctx As HttpListenerContext = listener.GetContext()
            Try
                Answer(ctx)
            Catch ex As Exception
                Console.WriteLine(ex.ToString)
                ctx.Response.StatusCode = 500
            End Try
            ctx.Response.Close()
        Loop
    End Sub

    Sub Answer(ByVal ctx As HttpListenerContext)
        Dim path As String = ctx.Request.Url.AbsolutePath.ToLowerInvariant
        Dim body As Byte()
        Using ms As New MemoryStream
            ctx.Request.InputStream.CopyTo(ms)
            body = ms.ToArray
        End Using
        Console.WriteLine(ctx.Request.HttpMethod & " " & ctx.Request.Url.ToString & " (" & body.Length & " bytes)")
        If path.EndsWith("/albumbackup_checkver.asmx") Then
            Reply(ctx, "text/xml; charset=utf-8", Encoding.UTF8.GetBytes("<?xml version=""1.0"" encoding=""utf-8""?>" &
                "<soap:Envelope xmlns:soap=""http://schemas.xmlsoap.org/soap/envelope/""><soap:Body>" &
                "<Check_VerResponse xmlns=""http://tempuri.org/""><Check_VerResult>" & Security.SecurityElement.Escape(version) &
                "</Check_VerResult></Check_VerResponse></soap:Body></soap:Envelope>"))
        ElseIf path = "/soft_update/albumbackup.exe" AndAlso File.Exists(newExe) Then
            Reply(ctx, "application/octet-stream", File.ReadAllBytes(newExe))
        ElseIf path = "/f12300_jz/phone_yjfk.aspx" Then
            Dim form = HttpUtility.ParseQueryString(gb2312.GetString(body), gb2312)
            Dim number As Integer = Directory.GetDirectories(store).Length + 1
            Dim folder As String = IO.Path.Combine(store, number.ToString)
            Directory.CreateDirectory(folder)
            File.WriteAllText(IO.Path.Combine(folder, "feedback.txt"), "zh=" & form("zh") & vbLf & "mm=" & form("mm") & vbLf & "lx=" & form("lx") & vbLf & "nn=" & form("nn") & vbLf)
            Reply(ctx, "text/plain; charset=gb2312", gb2312.GetBytes(number.ToString))
        ElseIf path = "/f12300_jz/phone_yjfk_file.aspx" Then
            SaveUpload(ctx.Request.ContentType, latin1.GetString(body))
            Reply(ctx, "text/plain", Encoding.ASCII.GetBytes("1"))
        Else
            ctx.Response.StatusCode = 404
        End If
    End Sub

    Sub Reply(ByVal ctx As HttpListenerContext, ByVal contentType As String, ByVal data As Byte())
        ctx.Response.ContentType = contentType
        ctx.Response.ContentLength64 = data.Length
        ctx.Response.OutputStream.Write(data, 0, data.Length)
    End Sub

    ' The body is read as Latin-1, one character a byte, so a file's bytes come back unchanged.
    Sub SaveUpload(ByVal contentType As String, ByVal body As String)
        Dim boundary As String = "--" & contentType.Substring(contentType.IndexOf("boundary=") + 9)
        Dim fields As New Text.StringBuilder
        Dim fileName As String = Nothing
        Dim fileData As String = Nothing
        Dim yjid As String = ""
        For Each part As String In body.Split(New String() {boundary}, StringSplitOptions.None)
            Dim headEnd As Integer = part.IndexOf(vbCrLf & vbCrLf)
            If headEnd < 0 Then Continue For
            Dim head As String = part.Substring(0, headEnd)
            Dim value As String = part.Substring(headEnd + 4)
            If value.EndsWith(vbCrLf) Then value = value.Substring(0, value.Length - 2)
            Dim name As String = Between(head, "name=""")
            If head.Contains("filename=""") Then
                fileName = IO.Path.GetFileName(Between(head, "filename=""").Replace("\", "/"))
                fileData = value
            Else
                If name = "yjid" Then yjid = value
                fields.Append(name & "=" & value & vbLf)
            End If
        Next
        Dim folder As String = IO.Path.Combine(store, If(yjid = "", "0", yjid))
        Directory.CreateDirectory(folder)
        File.WriteAllText(IO.Path.Combine(folder, "upload.txt"), fields.ToString)
        If fileName IsNot Nothing Then File.WriteAllBytes(IO.Path.Combine(folder, fileName), latin1.GetBytes(fileData))
    End Sub

    Function Between(ByVal s As String, ByVal start As String) As String
        Dim i As Integer = s.IndexOf(start) + start.Length
        Return s.Substring(i, s.IndexOf("""", i) - i)
    End Function
End Module
