Imports Newtonsoft.Json
Imports System.Net
Imports System.IO
Imports System.Data.SqlClient
Imports System.Text
Imports System.Drawing.Drawing2D
Imports System.Security.Cryptography
Imports System.Web
Imports System.Threading
Public Class clsDb
#Region "Http请求申明"
    ''' <summary>
    ''' Sent as the User-Agent header on every form POST built in this class (postData, UpLoadBq,
    ''' UpLoadTx, UpLoad_Yjfk). The GET helpers AI, AI_assis and RegUser leave the header unset.
    ''' </summary>
    Const sUserAgent As String = "Mozilla/4.0 (compatible; MSIE 7.0; Windows NT 5.2; .NET CLR 1.1.4322; .NET CLR 2.0.50727)"
    Const sContentType As String = "application/x-www-form-urlencoded"
    ''' <summary>
    ''' Form bodies are turned into gb2312 bytes before ContentLength is taken, so the length is a
    ''' byte count. A Chinese character takes two bytes in this encoding, so the byte count and the
    ''' character count differ.
    ''' </summary>
    Const sRequestEncoding As String = "gb2312"
    ''' <summary>
    ''' Every response body read in this class is decoded as gb2312. A server replying in another
    ''' encoding would give garbled text, and the numeric reply checks below would then fail.
    ''' </summary>
    Const sResponseEncoding As String = "gb2312"
#End Region
    Public Declare Auto Function PlaySound Lib "winmm.dll" (ByVal name As String, ByVal hmod As Integer, ByVal flags As Integer) As Integer
    Public Const SND_SYNC As Integer = &H0
    Public Const SND_ASYNC As Integer = &H1
    Public Const SND_FILENAME As Integer = &H20000
    Public Const SND_RESOURCE As Integer = &H40004
    ''' <summary>
    ''' SND_FILENAME makes the name a file path, and SND_ASYNC makes the call return at once while
    ''' the sound plays. The PlaySound result is discarded.
    ''' </summary>
    Public Shared Sub PlaySoundFile(ByVal filename As String)
        PlaySound(filename, 0, SND_FILENAME Or SND_ASYNC)
    End Sub

#Region "声明数据库连接串"
    ''' <summary>
    ''' Used once, during static initialization, to join the executable's folder and a directory
    ''' separator. DBName then appends the file name to that text, e.g. an executable in C:\App
    ''' gives C:\App\System.red.dll.
    ''' </summary>
    Private Shared AppPath As New Text.StringBuilder
    Private Shared DBName As String = AppPath.Append(String.Format("{0}{1}{2}", IO.Path.GetDirectoryName(Application.ExecutablePath), IO.Path.DirectorySeparatorChar, "")).ToString & "System.red.dll"
    ''' <summary>
    ''' No connection is kept in a field. Each helper below creates, opens and releases its own
    ''' connection from this string. Because the path comes from the executable's folder, the
    ''' database is found regardless of the current working directory.
    ''' </summary>
    Public Shared ConnectionString As String = "Data Source=" & DBName & ";New=False;Version=3;datetimeformat=CurrentCulture"
#End Region

    ''' <summary>
    ''' Returns a reader that is still open and owns its connection. CommandBehavior.CloseConnection
    ''' closes the connection when the caller closes the reader, so every caller must Close it, as
    ''' creatTable, UpLoadTx and files_gxwj do. A failing query disposes the connection and
    ''' rethrows, which creatTable uses to detect missing columns.
    ''' </summary>
    Public Shared Function ExecuteReader(ByVal sql As String) As System.Data.SQLite.SQLiteDataReader
        Dim conn As System.Data.SQLite.SQLiteConnection = New System.Data.SQLite.SQLiteConnection
        Dim cmd As New System.Data.SQLite.SQLiteCommand
        conn.ConnectionString = ConnectionString
        conn.Open() : cmd = conn.CreateCommand
        cmd.CommandText = sql
        Dim reader As System.Data.SQLite.SQLiteDataReader
        Try
            reader = cmd.ExecuteReader(CommandBehavior.CloseConnection)
        Catch
            conn.Dispose()
            Throw
        End Try
        cmd.Dispose()
        Return reader
    End Function

    ''' <summary>
    ''' Returns the first column of the first row, or Nothing if the statement yields no rows. The
    ''' Finally block releases the connection even when the query throws, and the exception still
    ''' reaches the caller. files_gxwj depends on this with an insert followed by select
    ''' last_insert_rowid() in one batch, which yields the new row id.
    ''' </summary>
    Public Shared Function ExecuteScalar(ByVal sql As String) As Object
        Dim Conn As System.Data.SQLite.SQLiteConnection = New System.Data.SQLite.SQLiteConnection
        Dim cmd As New System.Data.SQLite.SQLiteCommand
        Conn.ConnectionString = ConnectionString
        Conn.Open() : cmd = Conn.CreateCommand
        cmd.CommandText = sql
        Dim obj As Object
        Try
            obj = cmd.ExecuteScalar
        Finally
            Conn.Close() : cmd.Dispose() : Conn.Dispose()
        End Try
        Return obj
    End Function
    ''' <summary>
    ''' Hands the SQL to a TasksClass_sql instance run on a new thread and returns immediately. sql
    ''' is assigned before Start, so the thread sees it. The caller gets no row count, does not
    ''' wait, and has no ordering against later writes.
    ''' </summary>
    Public Shared Sub ExecuteNonQuery_Thread(ByVal sql As String)
        Dim tc = New TasksClass_sql
        Dim t As New Thread(AddressOf tc.ExecuteNonQuery)
        tc.sql = sql
        t.Start()
    End Sub


    ''' <summary>
    ''' Fills a DataTable through an adapter on a connection opened here. The rows stay in the
    ''' returned table after the connection is disposed. Errors from Open or Fill are not caught and
    ''' reach the caller.
    ''' </summary>
    Public Shared Function mytb(ByVal sql As String) As DataTable
        Dim Conn As System.Data.SQLite.SQLiteConnection = New System.Data.SQLite.SQLiteConnection
        Conn.ConnectionString = ConnectionString
        Conn.Open()
        Dim dapter As New System.Data.SQLite.SQLiteDataAdapter(sql, Conn)
        Dim bx As New DataTable
        dapter.Fill(bx)
        dapter.Dispose() : Conn.Dispose()
        bx.Dispose() : dapter.Dispose()
        Return bx
    End Function

    ''' <summary>
    ''' Returns the number of affected rows. Any exception is written to the daily error log with
    ''' the SQL text appended, and 0 is returned. A result of 0 therefore covers both "no row
    ''' matched" and "the statement failed".
    ''' </summary>
    Public Shared Function ExecuteNonQuery(ByVal sql As String) As Integer
        Dim Num As Integer
        Try
            Using Conn As System.Data.SQLite.SQLiteConnection = New System.Data.SQLite.SQLiteConnection
                Dim Cmd As New System.Data.SQLite.SQLiteCommand
                Conn.ConnectionString = ConnectionString
                Conn.Open() : Cmd = Conn.CreateCommand
                Cmd.CommandText = sql
                Num = Cmd.ExecuteNonQuery
                ' The Using block disposes the connection even if Close is skipped because an
                ' exception occurred.
                Conn.Close() : Cmd.Dispose()
            End Using
        Catch ER As Exception
            writeErrlog(language.GetString("clsdb_str4") & ER.ToString & sql)
        End Try
        Return Num
    End Function
    Public Shared Sub alert(ByVal str As String)
        MessageBox.Show(str, language.GetString("frmdef_str2"), MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub
    ''' <summary>
    ''' Appends the current time, the message and a separator line to a per-day file in the
    ''' process's current working directory, not the executable's folder. The file name is the date
    ''' in yyyy-MM-dd form followed by log.txt. If that write throws, the exception text goes to a
    ''' sibling file whose name has a space before log.txt. An exception from that second write
    ''' propagates. When the method returns, the value is always "1".
    ''' </summary>
    Public Shared Function writeErrlog(ByVal errStr As String) As String
        Dim strFileName As String
        Dim objWriter As StreamWriter
        Try
            strFileName = System.Environment.CurrentDirectory.ToString & "\" & Date.Now.ToString("yyyy-MM-dd") & "log.txt"
            objWriter = New StreamWriter(strFileName, True)
            ' The time and the message are joined with no separator between them.
            objWriter.WriteLine(Now.ToLongTimeString & errStr)
            objWriter.WriteLine("-----------------------------------------------------------------------------------------")
            objWriter.Close()
        Catch ex As Exception
            strFileName = System.Environment.CurrentDirectory.ToString & "\" & Date.Now.ToString("yyyy-MM-dd") & " log.txt"
            objWriter = New StreamWriter(strFileName, True)
            objWriter.WriteLine(Now.ToLongTimeString & " 写错误日志时时出错:" & ex.ToString)
            objWriter.WriteLine("-----------------------------------------------------------------------------------------")
            objWriter.Close()
        End Try
        Return "1"
    End Function
    ''' <summary>
    ''' Does nothing unless GlobalPort.writelog equals 1. Otherwise it numbers each line with the
    ''' shared logNumber counter and prints number, current time and text to the console.
    ''' </summary>
    Public Shared Sub log_sc(ByVal str As String)
        If GlobalPort.writelog = 1 Then
            logNumber += 1
            str = logNumber & " : " & Now & " : " & str
            Console.WriteLine(str)
            Console.Out.Flush()
        End If
    End Sub
    ''' <summary>
    ''' Converts the text to UTF-8 and then to Base64, so each entry is plain ASCII.
    ''' BinaryWriter.Write(String) prefixes each entry with its length, so entries can be read back
    ''' one at a time with BinaryReader.ReadString. The file is opened with FileShare.ReadWrite, so
    ''' other open handles on it do not block the append.
    ''' </summary>
    Public Shared Sub log_write(ByVal str As String)
        str = System.Convert.ToBase64String(System.Text.Encoding.UTF8.GetBytes(str))
        Dim path As String = System.Environment.CurrentDirectory.ToString & "\" & Date.Now.ToString("yyyy-MM-dd") & "log.bin"
        Using log As New System.IO.FileStream(path, System.IO.FileMode.Append, IO.FileAccess.Write, FileShare.ReadWrite)
            Using bw As New BinaryWriter(log)
                bw.Write(str)
            End Using
            log.Close()
        End Using
    End Sub

    ''' <summary>
    ''' Appends a fixed suffix, hashes the gb2312 bytes with MD5, and returns 32 lowercase hex
    ''' digits. Each byte is padded to two digits, e.g. 0x0A gives "a" and then "0a". Changing the
    ''' suffix or the encoding changes every result, so values hashed earlier would no longer match.
    ''' </summary>
    Public Shared Function GETMD5(ByVal s As String) As String
        Dim md5 As MD5CryptoServiceProvider = New MD5CryptoServiceProvider()
        Dim hash As StringBuilder = New StringBuilder(32)
        s += "(#$%)"
        Dim data() As Byte = md5.ComputeHash(System.Text.Encoding.GetEncoding("gb2312").GetBytes(s))
        For i As Integer = 0 To data.Length - 1
            hash.Append(data(i).ToString("x").PadLeft(2, "0"))
        Next
        Return hash.ToString()
    End Function
    '网络请求
    Public Shared Function postData(strUrl As String, strParm As String) As String
        ' Posts strParm as a url-encoded form body and returns the reply text. On any exception it
        ' returns the exception's message instead, so a server reply and an error arrive in the
        ' same string.
        Dim strResponse As String = ""
        Try
            Dim encoding As Text.Encoding = Text.Encoding.GetEncoding(sRequestEncoding)
            Dim postBytes As Byte() = encoding.GetBytes(strParm)
            Dim request As System.Net.HttpWebRequest = System.Net.WebRequest.Create(strUrl)
            If request Is Nothing Then
                strResponse = language.GetString("clsdb_str5") & strUrl
                Return strResponse
            End If
            request.UserAgent = sUserAgent
            request.ContentType = sContentType
            request.Method = "POST"
            ' ContentLength must be set before GetRequestStream. It uses the encoded byte length
            ' so that the header matches the bytes written.
            request.ContentLength = postBytes.Length
            Dim requestStream As Stream = request.GetRequestStream()
            requestStream.Write(postBytes, 0, postBytes.Length)
            requestStream.Close()
            ' GetResponse throws a WebException for error status codes. That exception lands in
            ' the Catch and its message becomes the return value.
            Dim responseStream As Stream = request.GetResponse().GetResponseStream()
            Dim responseReader As StreamReader = New StreamReader(responseStream, Text.Encoding.GetEncoding(sResponseEncoding))
            strResponse = responseReader.ReadToEnd()
            responseReader.Close()
            responseStream.Close()
            Return strResponse
        Catch ex As Exception
            Return ex.Message
        End Try
    End Function
    ''' <summary>
    ''' Posts one local bq record and interprets the reply. An empty reply, "-1" or "-2" becomes a
    ''' localized message. Any other numeric reply is taken as the server's id: it is written into
    ''' the local row with fresh timestamps and bf=1, and the result becomes "1". Non-numeric text
    ''' is returned as is. When tp is "1", a matching RTF file is then uploaded through Up_wj,
    ''' whatever the reply was.
    ''' </summary>
    Public Shared Function UpLoadBq(ByVal shbid As String, ByVal uid As String, ByVal wz As String, ByVal zh As String, ByVal mm As String, ByVal wlid As String, ByVal bqid As String, ByVal bqnn As String, ByVal bqsj As String, ByVal isExit As String, ByVal flid As String, ByVal lbid As String, ByVal bj As String, ByVal tp As String, ByVal gxsj As String, ByVal wym As String, status As String) As String
        writeErrlog("UpLoadB_bqid：" & bqid)
        Dim strResponse As String = ""
        Dim strurl As String = ""
        Dim strParm As String = ""
        Dim encoding As Text.Encoding
        Try
            ' A wlid of "0" is posted as an empty bqid value rather than as "0".
            If wlid = "0" Then
                wlid = ""
            End If
            ' Only bqnn, zh and mm are URL-encoded. Every other value is concatenated into the
            ' body unchanged, so each must be free of & and = to stay a single field.
            bqnn = HttpUtility.UrlEncode(bqnn, System.Text.Encoding.GetEncoding("gb2312"))
            zh = HttpUtility.UrlEncode(zh, System.Text.Encoding.GetEncoding("gb2312"))
            mm = HttpUtility.UrlEncode(mm, System.Text.Encoding.GetEncoding("gb2312"))

            strurl = http & wz.ToLower.Replace("http://", "") & "/F12300_JZ/phone_WS_BqAll.aspx"
            ' CDate throws on an unparsable bqsj. The exception is caught, its message is
            ' returned, and nothing is posted. The value is then sent in 24-hour yyyy-MM-dd
            ' HH:mm:ss form.
            bqsj = Format(CDate(bqsj), "yyyy-MM-dd HH:mm:ss")
            strParm = "zh=" & zh & "&mm=" & mm & "&bqid=" & wlid & "&bqNn=" & bqnn & "&bqsj=" & bqsj & "&over=" & isExit & "&flid=" & flid & "&lbid=" & lbid & "&bj=" & bj & "&tp=" & tp & "&gxsj=" & gxsj & "&wym=" & wym & "&sbbm=" & hy.wym & "&status=" & status
            encoding = System.Text.Encoding.GetEncoding("gb2312")
            Dim postData As Byte() = encoding.GetBytes(strParm)
            Dim request As System.Net.HttpWebRequest = System.Net.WebRequest.Create(strurl)
            If request Is Nothing Then
                strResponse = language.GetString("clsdb_str5") & strurl
                Return strResponse
            End If
            request.UserAgent = sUserAgent
            request.ContentType = sContentType
            request.Method = "POST"
            request.ContentLength = postData.Length
            Dim requestStream As Stream = request.GetRequestStream()
            requestStream.Write(postData, 0, postData.Length)
            requestStream.Close()
            Dim responseStream As Stream = request.GetResponse().GetResponseStream()

            Dim responseReader As StreamReader = New StreamReader(responseStream, Text.Encoding.GetEncoding(sResponseEncoding))
            strResponse = responseReader.ReadToEnd()
            responseReader.Close()
            responseStream.Close()
            Dim sql As String = ""
            Select Case strResponse
                Case ""
                    strResponse = language.GetString("clsdb_str6")
                Case "-1"
                    strResponse = language.GetString("clsdb_str7")
                Case "-2"
                    strResponse = language.GetString("clsdb_str8")
                Case Else
                    ' The reply is placed unquoted into the SQL only after IsNumeric accepts it.
                    ' For example, a reply of "587" sets wlid=587 and bf=1 on the row whose id
                    ' equals bqid, and the method returns "1".
                    If IsNumeric(strResponse) Then
                        sql = "update bq set wlid=" & strResponse & ",gxsj='" & hf_class.shiqu_time() & "',tbsj='" & hf_class.shiqu_time_new() & "',sbbm='" & Replace(GlobalHy.hy.wym, "'", "''") & "',bf=1 WHERE id='" & Replace(bqid, "'", "''") & "'"
                        ExecuteNonQuery(sql)
                        ' wlid is replaced by the server id before the RTF upload below, so Up_wj
                        ' sends that id. If the reply was not numeric, the incoming wlid is sent
                        ' instead, which is blank when it was "0".
                        wlid = strResponse
                        strResponse = "1"
                    End If
            End Select
            If tp = "1" Then
                Dim strFilePath As String = ""
                ' The path is relative and resolves against the current working directory, e.g.
                ' uid "7" and bqid "15" give file\7-15.rtf. Up_wj's result is discarded, so a
                ' failed file upload does not change what this method returns.
                strFilePath = "file\" & uid & "-" & bqid & ".rtf"
                Dim fileinfo_zip As New FileInfo(strFilePath)
                If File.Exists(strFilePath) Then
                    strFilePath = fileinfo_zip.FullName
                    Dim sReturn As String = Up_wj(wz, shbid, strFilePath, uid, wlid) '上传文件RTF
                End If
            End If
            Return strResponse
        Catch ex As Exception
            Return ex.Message
        End Try
    End Function
    ''' <summary>
    ''' Sets bf=1 on a single bq row, the same flag UpLoadBq sets after a successful upload. Quotes
    ''' in id are doubled so that they stay inside the literal.
    ''' </summary>
    Public Shared Sub bf(id As String)
        Dim sql As String = "update bq set bf=1  WHERE id='" & Replace(id, "'", "''") & "'"
        ExecuteNonQuery(sql)
    End Sub
    ''' <summary>
    ''' Sends a GET with zh, mm and nn URL-encoded into the query string and returns the body
    ''' decoded as gb2312. Any exception returns its message instead of throwing.
    ''' </summary>
    Public Shared Function AI(ByVal wz As String, ByVal zh As String, ByVal mm As String, ByVal nn As String) As String
        Dim sql As String = ""
        Dim strUrl As String = ""
        Dim retrunstring As String = ""

        Try
            zh = HttpUtility.UrlEncode(zh, System.Text.Encoding.GetEncoding("gb2312"))
            mm = HttpUtility.UrlEncode(mm, System.Text.Encoding.GetEncoding("gb2312"))
            nn = HttpUtility.UrlEncode(nn, System.Text.Encoding.GetEncoding("gb2312"))
            strUrl = http & wz.ToLower.Replace("http://", "") & "/F12300_JZ/AI.aspx?zh=" & zh & "&mm=" & mm & "&nn=" & nn
            Dim request As HttpWebRequest
            Dim response As WebResponse
            Dim reader As StreamReader
            request = CType(HttpWebRequest.Create(strUrl), HttpWebRequest)
            response = request.GetResponse
            reader = New StreamReader(response.GetResponseStream, Encoding.GetEncoding("gb2312"))
            retrunstring = reader.ReadToEnd
            reader.Close() : response.Close()
            Return retrunstring
        Catch ex As Exception
            Return ex.Message
        End Try
    End Function
    ''' <summary>
    ''' Same request flow as AI but against ai_new.aspx, with an extra lb value. Unlike the other
    ''' three values, lb is appended without encoding, so it must already be safe for a query
    ''' string.
    ''' </summary>
    Public Shared Function AI_assis(ByVal wz As String, ByVal zh As String, ByVal mm As String, ByVal nn As String, ByVal lb As String) As String
        Dim sql As String = ""
        Dim strUrl As String = ""
        Dim retrunstring As String = ""

        Try
            zh = HttpUtility.UrlEncode(zh, System.Text.Encoding.GetEncoding("gb2312"))
            mm = HttpUtility.UrlEncode(mm, System.Text.Encoding.GetEncoding("gb2312"))
            nn = HttpUtility.UrlEncode(nn, System.Text.Encoding.GetEncoding("gb2312"))
            strUrl = http & wz.ToLower.Replace("http://", "") & "/F12300_JZ/ai_new.aspx?zh=" & zh & "&mm=" & mm & "&nn=" & nn & "&lb=" & lb
            Dim request As HttpWebRequest
            Dim response As WebResponse
            Dim reader As StreamReader
            request = CType(HttpWebRequest.Create(strUrl), HttpWebRequest)
            response = request.GetResponse
            reader = New StreamReader(response.GetResponseStream, Encoding.GetEncoding("gb2312"))
            retrunstring = reader.ReadToEnd
            reader.Close() : response.Close()
            Return retrunstring
        Catch ex As Exception
            Return ex.Message
        End Try
    End Function
    ''' <summary>
    ''' Brings the schema up to date by probing each expected column with a one-row SELECT. When
    ''' ExecuteReader throws, typically because the column is missing, the Catch adds that column
    ''' with ALTER TABLE. On later runs the probes succeed, so nothing changes. A probe that fails
    ''' for another reason also triggers an ALTER, whose own failure ExecuteNonQuery only logs. To
    ''' add a column, add another probe/ALTER pair.
    ''' </summary>
    Public Shared Sub creatTable()
        Dim reader As System.Data.SQLite.SQLiteDataReader
        Dim sql As String
        Try
            ' limit 0,1 reads at most one row. An empty table still passes the probe, because
            ' SQLite resolves column names when the statement is prepared, not when rows are read.
            sql = "SELECT pos FROM bq limit 0,1"
            reader = ExecuteReader(sql)
            reader.Close()
        Catch
            sql = "ALTER TABLE bq ADD COLUMN pos int"
            ExecuteNonQuery(sql)
        End Try
        Try
            sql = "SELECT files FROM bq limit 0,1"
            reader = ExecuteReader(sql)
            reader.Close()
        Catch
            sql = "ALTER TABLE bq ADD COLUMN files text"
            ExecuteNonQuery(sql)
        End Try
        Try
            sql = "SELECT fileswl FROM bq limit 0,1"
            reader = ExecuteReader(sql)
            reader.Close()
        Catch
            sql = "ALTER TABLE bq ADD COLUMN fileswl text"
            ExecuteNonQuery(sql)
        End Try
        Try
            sql = "SELECT bqid FROM fl limit 0,1"
            reader = ExecuteReader(sql)
            reader.Close()
        Catch
            sql = "ALTER TABLE fl ADD COLUMN bqid int"
            ExecuteNonQuery(sql)
        End Try
        Try
            sql = "SELECT bqid FROM sj limit 0,1"
            reader = ExecuteReader(sql)
            reader.Close()
        Catch
            sql = "ALTER TABLE sj ADD COLUMN bqid int"
            ExecuteNonQuery(sql)
        End Try
        Try
            sql = "SELECT bjbqid FROM sj limit 0,1"
            reader = ExecuteReader(sql)
            reader.Close()
        Catch
            sql = "ALTER TABLE sj ADD COLUMN bjbqid int"
            ExecuteNonQuery(sql)
        End Try
        Try
            sql = "SELECT qbbqid FROM sj limit 0,1"
            reader = ExecuteReader(sql)
            reader.Close()
        Catch
            sql = "ALTER TABLE sj ADD COLUMN qbbqid int"
            ExecuteNonQuery(sql)
        End Try
        Try
            sql = "SELECT read FROM sj limit 0,1"
            reader = ExecuteReader(sql)
            reader.Close()
        Catch
            sql = "ALTER TABLE sj ADD COLUMN read int"
            ExecuteNonQuery(sql)
        End Try
        Try
            sql = "SELECT yd FROM sj limit 0,1"
            reader = ExecuteReader(sql)
            reader.Close()
        Catch
            sql = "ALTER TABLE sj ADD COLUMN yd int"
            ExecuteNonQuery(sql)
        End Try
    End Sub
    ''' <summary>
    ''' Reads one tx row by local id, posts all of its fields to txtb.aspx, and stores the numeric
    ''' reply as that row's wlid. Replies are mapped the same way as in UpLoadBq. Empty, "-1" and
    ''' "-2" become localized messages, a number becomes "1", and other text is returned unchanged.
    ''' </summary>
    Public Shared Function UpLoadTx(ByVal wz As String, ByVal zh As String, ByVal mm As String, ByVal txid As String, Optional ByVal islast As String = "") As String
        Dim strResponse As String = ""
        Dim strurl As String = ""
        Dim strParm As String = ""
        Dim encoding As Text.Encoding
        Try
            Dim reader As System.Data.SQLite.SQLiteDataReader
            Dim wlid As String, jlsj As String, rq As String, kssj As String, jssj As String, nn As String, lx As String, strMy As String, mx As String, status As String, jgsj As String
            Dim sql As String
            sql = "select * FROM tx WHERE id='" & Replace(txid, "'", "''") & "'"
            reader = ExecuteReader(sql)
            ' If no row matches, a localized message is returned. The reader is closed first
            ' because its connection stays open until the reader closes.
            If reader.Read() Then
                wlid = (reader.Item("wlid")).ToString
                jlsj = (reader.Item("jlsj")).ToString
                rq = (reader.Item("rq")).ToString
                kssj = (reader.Item("kssj")).ToString
                jssj = (reader.Item("jssj")).ToString
                nn = (reader.Item("nn")).ToString
                lx = (reader.Item("lx")).ToString
                strMy = (reader.Item("my")).ToString
                mx = (reader.Item("mx")).ToString
                status = (reader.Item("status")).ToString
                jgsj = (reader.Item("jgsj")).ToString
            Else
                strResponse = language.GetString("clsdb_str11")
                reader.Close()
                Return strResponse
            End If
            ' The reader, and with it the connection, is closed before the network call, so no
            ' database connection is held during the request.
            reader.Close()
            nn = HttpUtility.UrlEncode(nn, System.Text.Encoding.GetEncoding("gb2312"))
            zh = HttpUtility.UrlEncode(zh, System.Text.Encoding.GetEncoding("gb2312"))
            mm = HttpUtility.UrlEncode(mm, System.Text.Encoding.GetEncoding("gb2312"))
            strurl = http & wz.ToLower.Replace("http://", "") & "/F12300_JZ/txtb.aspx"
            ' Every value read from the row goes through this gb2312 URL-encoding, so commas,
            ' spaces or & in the fields cannot break the form body. The local wlid is posted under
            ' the field name txid.
            Dim enc = Function(v As String) HttpUtility.UrlEncode(v, System.Text.Encoding.GetEncoding("gb2312"))
            strParm = "zh=" & zh & "&mm=" & mm & "&txid=" & enc(wlid) & "&jlsj=" & enc(jlsj) & "&rq=" & enc(rq) & "&kssj=" & enc(kssj) & "&jssj=" & enc(jssj) & "&nn=" & nn & "&lx=" & enc(lx) & "&strMy=" & enc(strMy) & "&mx=" & enc(mx) & "&status=" & enc(status) & "&jgsj=" & enc(jgsj) & ""
            encoding = System.Text.Encoding.GetEncoding("gb2312")
            Dim postData As Byte() = encoding.GetBytes(strParm)
            Dim request As System.Net.HttpWebRequest = System.Net.WebRequest.Create(strurl)
            If request Is Nothing Then
                strResponse = language.GetString("clsdb_str5") & strurl
                Return strResponse
            End If
            request.UserAgent = sUserAgent
            request.ContentType = sContentType
            request.Method = "POST"

            request.ContentLength = postData.Length
            Dim requestStream As Stream = request.GetRequestStream()
            requestStream.Write(postData, 0, postData.Length)
            requestStream.Close()
            Dim responseStream As Stream = request.GetResponse().GetResponseStream()
            Dim responseReader As New StreamReader(responseStream, System.Text.Encoding.GetEncoding("gb2312"))
            strResponse = responseReader.ReadToEnd()
            responseReader.Close()
            responseStream.Close()
            Select Case strResponse
                Case ""
                    strResponse = language.GetString("clsdb_str6")
                Case "-1"
                    strResponse = language.GetString("clsdb_str7")
                Case "-2"
                    strResponse = language.GetString("clsdb_str8")
                Case Else
                    ' A numeric reply such as "42" is written unquoted as tx.wlid for the row
                    ' given by txid, and "1" is returned in its place.
                    If IsNumeric(strResponse) Then
                        sql = "update tx set wlid=" & strResponse & " WHERE id='" & Replace(txid, "'", "''") & "'"
                        ExecuteNonQuery(sql)
                        strResponse = "1"
                    End If
            End Select
            Return strResponse
        Catch ex As Exception
            Return ex.Message
        End Try
    End Function
    ''' <summary>
    ''' Sends a GET to hy.wz with zh, mm and xm URL-encoded. Reply "1" is passed through. Replies
    ''' "0", "2" and "3" become localized messages. Any other reply gives an empty string. An
    ''' exception returns a localized prefix followed by its message.
    ''' </summary>
    Public Shared Function RegUser(ByVal xm As String, ByVal zh As String, ByVal mm As String) As String
        Dim request As HttpWebRequest
        Dim response As WebResponse
        Dim reader As StreamReader
        Dim strurl As String = ""
        Try
            strurl = ""
            zh = HttpUtility.UrlEncode(zh, System.Text.Encoding.GetEncoding("gb2312"))
            mm = HttpUtility.UrlEncode(mm, System.Text.Encoding.GetEncoding("gb2312"))
            xm = HttpUtility.UrlEncode(xm, System.Text.Encoding.GetEncoding("gb2312"))
            strurl = http & hy.wz & "/F12300_JZ/jz_server_zc.aspx?uid=" & zh & "&pwd=" & mm & "&xm=" & xm
            request = CType(HttpWebRequest.Create(strurl), HttpWebRequest) : response = request.GetResponse
            reader = New StreamReader(response.GetResponseStream, Encoding.GetEncoding("gb2312"))
            Dim retrunstring As String = reader.ReadToEnd
            reader.Close() : response.Close()
            Select Case retrunstring
                Case "0"
                    Return language.GetString("clsdb_str12")
                Case "1"
                    Return "1"
                Case "2"
                    Return language.GetString("clsdb_str13")
                Case "3"
                    Return language.GetString("clsdb_str14")
                Case Else
            End Select
            Return ""
        Catch I As Exception
            Return language.GetString("clsdb_str15") & I.Message
        End Try
    End Function
    ''' <summary>
    ''' Maps "1" through "6" to localized day names. Every other input, including "0", "7" and an
    ''' empty value, falls through to clsdb_str22.
    ''' </summary>
    Public Shared Function sdWeekdayName(ByVal strDay As String) As String
        sdWeekdayName = ""
        Select Case strDay
            Case "1"
                sdWeekdayName = language.GetString("clsdb_str16")
            Case "2"
                sdWeekdayName = language.GetString("clsdb_str17")
            Case "3"
                sdWeekdayName = language.GetString("clsdb_str18")
            Case "4"
                sdWeekdayName = language.GetString("clsdb_str19")
            Case "5"
                sdWeekdayName = language.GetString("clsdb_str20")
            Case "6"
                sdWeekdayName = language.GetString("clsdb_str21")
            Case Else
                sdWeekdayName = language.GetString("clsdb_str22")
        End Select
    End Function
    ''' <summary>
    ''' Fits the image inside width by height while keeping its aspect ratio, and reports the final
    ''' size through the ByRef strings. If the image already fits, the file is moved to
    ''' thumbnailPath unchanged, so the source path no longer exists afterwards. Otherwise a scaled
    ''' JPEG is written and the source stays.
    ''' </summary>
    Public Shared Sub MakeThumbnail_noscyt(ByVal originalImagePath As String, ByVal thumbnailPath As String, _
            ByVal width As Integer, ByVal height As Integer, ByRef real_width As String, ByRef real_height As String)

        Dim originalImage As Image = Drawing.Image.FromFile(originalImagePath)


        Dim towidth As Integer = width
        Dim toheight As Integer = height
        Dim x As Integer = 0
        Dim y As Integer = 0
        Dim ow As Integer = originalImage.Width
        Dim oh As Integer = originalImage.Height
        If ow <= towidth And oh <= toheight Then
            towidth = ow
            toheight = oh
            real_width = towidth
            real_height = toheight
            ' Image.FromFile keeps the file locked until disposal, so the image must be disposed
            ' here before Rename can move the file.
            originalImage.Dispose()
            Rename(originalImagePath, thumbnailPath)
            Exit Sub
        End If
        ' convert_width is the height the image would have at the target width, and convert_height
        ' is the width it would have at the target height. For 800x600 into 120x120:
        ' 600*120/800=90 fits, giving 120x90. For 600x800: 160 exceeds 120, so the width becomes
        ' 600*120/800=90, giving 90x120. The Integer assignment rounds the Double result.
        Dim convert_width As Integer = oh * towidth / ow
        Dim convert_height As Integer = ow * toheight / oh
        If convert_width <= toheight Then
            toheight = convert_width
        Else
            If convert_height <= towidth Then
                towidth = convert_height
            End If
        End If
        real_width = towidth
        real_height = toheight
        Dim bitmap As Image = Nothing
        Dim g As Graphics = Nothing
        Try
            bitmap = New Bitmap(towidth, toheight)
            g = Graphics.FromImage(bitmap)
            g.InterpolationMode = InterpolationMode.High
            g.SmoothingMode = SmoothingMode.HighQuality
            g.Clear(Color.Transparent)
            g.DrawImage(originalImage, New Rectangle(0, 0, towidth, toheight), New Rectangle(x, y, ow, oh), GraphicsUnit.Pixel)
            ' The output is always saved as JPEG, whatever extension thumbnailPath has.
            bitmap.Save(thumbnailPath, Imaging.ImageFormat.Jpeg)
        Catch ex As Exception
            Throw ex
        Finally
            originalImage.Dispose()
            If bitmap IsNot Nothing Then bitmap.Dispose()
            If g IsNot Nothing Then g.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Scales only when the source is wider than width. Otherwise the output keeps the original
    ''' size but is still re-encoded as JPEG. "W" keeps width and derives the height, e.g. 1600x1200
    ''' at width 120 gives 1200*120/1600=90. "H" keeps height and derives the width. "HW", or any
    ''' unknown mode, stretches to exactly width by height. "Cut" crops a centred region that
    ''' matches the target ratio.
    ''' </summary>
    Public Shared Sub MakeThumbnail(ByVal originalImagePath As String, ByVal thumbnailPath As String, ByVal width As Integer, ByVal height As Integer, ByVal mode As String)

        Dim originalImage As Image = Drawing.Image.FromFile(originalImagePath)

        Dim towidth As Integer = width
        Dim toheight As Integer = height

        Dim x As Integer = 0
        Dim y As Integer = 0
        Dim ow As Integer = originalImage.Width
        Dim oh As Integer = originalImage.Height

        If ow > width Then '是否是因宽度原因产生的比例缩小
            Select Case mode
                Case "HW"
                    Exit Select
                Case "W"
                    toheight = originalImage.Height * width / originalImage.Width
                Case "H"
                    towidth = originalImage.Width * height / originalImage.Height
                Case "Cut"
                    ' When the source is wider than the target ratio, full height is kept and a
                    ' centred strip is cut. For example, 1600x900 into 120x120 gives ow=900 and
                    ' x=(1600-900)/2=350. Otherwise full width is kept and the crop is centred
                    ' vertically.
                    If (originalImage.Width / originalImage.Height > towidth / toheight) Then
                        oh = originalImage.Height
                        ow = originalImage.Height * towidth / toheight
                        y = 0
                        x = (originalImage.Width - ow) / 2
                    Else
                        ow = originalImage.Width
                        oh = originalImage.Width * height / towidth
                        x = 0
                        y = (originalImage.Height - oh) / 2
                    End If
            End Select
        Else
            toheight = oh
            towidth = ow
        End If
        Dim bitmap As Image = Nothing
        Dim g As Graphics = Nothing

        Try
            bitmap = New Bitmap(towidth, toheight)
            g = Graphics.FromImage(bitmap)
            g.InterpolationMode = InterpolationMode.High
            g.SmoothingMode = SmoothingMode.HighQuality
            g.Clear(Color.Transparent)
            g.DrawImage(originalImage, New Rectangle(0, 0, towidth, toheight), New Rectangle(x, y, ow, oh), GraphicsUnit.Pixel)
            bitmap.Save(thumbnailPath, Imaging.ImageFormat.Jpeg)
        Catch ex As Exception
            ' A message box appears before the exception is rethrown, even if the caller handles
            ' the error.
            MsgBox(ex.ToString)
            Throw ex
        Finally
            originalImage.Dispose()
            If bitmap IsNot Nothing Then bitmap.Dispose()
            If g IsNot Nothing Then g.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Renames one fl row, trimming the name and doubling its quotes, and stamps gxsj. It then sets
    ''' flbf=0 on every sj row, not only related ones. Returns the timestamp it used.
    ''' ExecuteNonQuery logs its own errors, so Nothing comes back only from exceptions raised here,
    ''' such as when mc is Nothing.
    ''' </summary>
    Public Shared Function update_fl(ByVal id As String, ByVal mc As String) As String
        Try
            Dim gxsj As String = hf_class.shiqu_time() '更新时间
            Dim strSQL As String = "update fl set name='" & mc.Trim.Replace("'", "''") & "',gxsj='" & gxsj & "' where id='" & Replace(id, "'", "''") & "'"
            ExecuteNonQuery(strSQL)
            strSQL = "update sj set flbf=0"
            ExecuteNonQuery(strSQL)
            Return gxsj
        Catch ex As Exception
            writeErrlog("更新数据时出错：" & ex.ToString)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Depth-first, pre-order search by exact, case-sensitive text. The node itself is tested
    ''' first. Each child with children is searched recursively, and that recursion tests the
    ''' child's own text first. A leaf child is tested directly. Returns the first match in that
    ''' order, or Nothing.
    ''' </summary>
    Public Shared Function FindNode(ByVal node As TreeNode, ByVal name As String) As TreeNode
        Dim n2 As TreeNode = Nothing
        If String.Equals(node.Text, name) Then
            Return node
        Else
            For Each n As TreeNode In node.Nodes
                If n.Nodes.Count <> 0 Then
                    n2 = FindNode(n, name)
                    If n2 IsNot Nothing Then
                        Return n2
                    End If
                End If
                If String.Equals(n.Text, name) Then
                    Return n
                End If
            Next
        End If
        Return n2
    End Function
    ''' <summary>
    ''' Uploads the file as a multipart form together with uid, shbid and wlid. Returns "" when the
    ''' file does not exist. If the upload throws, the exception message is returned. Exceptions
    ''' from building the request happen outside the Try and propagate.
    ''' </summary>
    Public Shared Function Up_wj(ByVal wz As String, ByVal shbid As String, ByVal wjmc As String, ByVal uid As String, ByVal wlid As String) As String ' 上传文件
        If File.Exists(wjmc) Then
            Dim up As New upload_dll.MultiPartUpLoad(http & wz & "/F12300_JZ/phone_WS_Bq_UP.aspx")
            up.WriteTextItem("uid", uid)
            up.WriteTextItem2("shbid", shbid)
            up.WriteTextItem3("wlid", wlid)
            up.WriteFile("File1", wjmc)
            Try
                Dim strResult As Byte()
                strResult = up.UpLoad()
                Dim s As String = ""
                Dim i As Long
                ' Each reply byte becomes one character via Chr, so the text is exact only for
                ' single-byte replies such as ASCII digits. An empty reply gives UBound -1, so the
                ' loop is skipped and "" is returned.
                For i = 0 To UBound(strResult, 1)
                    s = s & Chr(CInt(strResult(i)))
                Next

                Return s

            Catch ex As Exception
                Return ex.Message
            End Try
        End If
        Return ""
    End Function
    ''' <summary>
    ''' Streams the response body into server_path, replacing any existing file, and returns "1".
    ''' Any failure during the request or the write returns "0".
    ''' </summary>
    Public Shared Function hq_img(ByVal url As String, ByVal server_path As String) As String

        Try
            Dim webre As System.Net.WebRequest = System.Net.WebRequest.Create(url)
            Using wr As System.Net.WebResponse = webre.GetResponse()
                Dim netImg As System.IO.Stream = wr.GetResponseStream()
                Dim readImg As New System.IO.BinaryReader(netImg)

                Using fs As System.IO.FileStream = System.IO.File.Create(server_path)
                    readImg.BaseStream.CopyTo(fs)
                End Using
                hq_img = "1"
                readImg.Close()
            End Using
        Catch ex As Exception
            hq_img = "0"
        End Try
    End Function
    ''' <summary>
    ''' CreateDirectory also creates missing parent folders, so one call is enough for a nested
    ''' path.
    ''' </summary>
    Public Shared Sub jcml(ByVal path As String)
        If System.IO.Directory.Exists(path) = False Then
            System.IO.Directory.CreateDirectory(path)
        End If
    End Sub

    ''' <summary>
    ''' Uses hf_class.CheckICCProfile's result. A result of 2 deletes the file, and delete errors
    ''' are ignored. A result of 1 redraws the file through cltp before continuing. Then a .jpg,
    ''' .png or .jpeg larger than 51200 bytes gets a 120-pixel-wide "W" thumbnail in the same
    ''' folder, e.g. photo.JPG becomes thumbphoto.JPG.
    ''' </summary>
    Public Shared Sub Thumb(ByVal sourceFile As String)
        If File.Exists(sourceFile) Then
            Dim result As Integer = hf_class.CheckICCProfile(sourceFile)
            If result = 2 Then '无效图片
                Try
                    File.Delete(sourceFile)
                Catch ex As Exception

                End Try

            Else
                If result = 1 Then '异常但是有由于图片插入了信息而出现的问题，此类问题把图片重绘，去除附加信息
                    cltp(sourceFile)
                End If
                ' The FileInfo is created after cltp may have rewritten the file, so the size test
                ' sees the redrawn file.
                Dim fileinfo_zip As New FileInfo(sourceFile)
                Dim file_size As Long = fileinfo_zip.Length
                If (LCase(fileinfo_zip.Extension) = ".jpg" Or LCase(fileinfo_zip.Extension) = ".png" Or LCase(fileinfo_zip.Extension) = ".jpeg") AndAlso file_size / 1024 > 50 Then
                    Dim newfilename As String = "thumb" & fileinfo_zip.Name
                    Dim newfilerootPath As String = fileinfo_zip.Directory.FullName
                    Dim newfilefullpath As String = newfilerootPath & "\" & newfilename
                    MakeThumbnail(sourceFile, newfilefullpath, 120, 120, "W")

                End If
            End If

        End If


    End Sub
    ''' <summary>
    ''' Copies only the pixels into a new bitmap, so metadata embedded in the file is not carried
    ''' over. The copy is saved as JPEG under a new_ prefix, then the original is deleted and the
    ''' copy renamed to the original name. Disposing the source bitmap first releases its file lock
    ''' so the delete can succeed. Failures are shown in message boxes instead of being thrown.
    ''' </summary>
    Public Shared Sub cltp(ByVal filename As String)
        Using image As New Bitmap(filename)
            Dim target As New Bitmap(image.Width, image.Height)
            Using g As Graphics = Graphics.FromImage(target)
                g.DrawImage(image, New Rectangle(0, 0, image.Width, image.Height))
            End Using
            Dim newpath As String = System.IO.Path.Combine(System.IO.Path.GetDirectoryName(filename), "new_" & System.IO.Path.GetFileName(filename))
            target.Save(newpath, Imaging.ImageFormat.Jpeg)
            target.Dispose()
        End Using
        If IO.File.Exists(filename) Then
            Try
                IO.File.Delete(filename)
            Catch ex As Exception
                MessageBox.Show(language.GetString("listfj_str2"))
            End Try
            Try
                Rename(System.IO.Path.Combine(System.IO.Path.GetDirectoryName(filename), "new_" & System.IO.Path.GetFileName(filename)), filename)
            Catch ex As Exception
                MessageBox.Show(language.GetString("clsdb_str1") & ex.Message)
            End Try
        End If
    End Sub


    ''' <summary>
    ''' Inserts a bq_file row only if no row with status=0 already has the same wym and name.
    ''' Otherwise it does nothing. Val turns a non-numeric curWLID into 0. The insert and
    ''' last_insert_rowid run as one batch, so clid receives the new id. That id goes to a
    ''' background thread, but only when HostList has entries.
    ''' </summary>
    Public Shared Sub files_gxwj(file As String, name As String, curID As String, curWLID As String, curWYM As String, Forms As Form) '用留修改
        Dim num As Integer = 0
        Dim strSql As String
        Dim clid As String = ""
        Dim read As System.Data.SQLite.SQLiteDataReader
        strSql = "select * from bq_file where status=0 and wym='" & Replace(curWYM, "'", "''") & "' and name='" & Replace(name, "'", "''") & "'"
        read = ExecuteReader(strSql)
        If read.Read() Then
            num = 1
        End If
        read.Close()

        If num = 0 Then  '不存在，则新建
            strSql = "insert into bq_file(bqid,wlid,name,file1,sj,zt,wym,sbbm,status,cjsj)values('" & Replace(curID, "'", "''") & "'," & Val(curWLID) & ",'" & name.Replace("'", "''") & "','" & file.Replace("'", "''") & "','" & hf_class.get_bqifilesj() & "',1,'" & Replace(curWYM, "'", "''") & "','" & Replace(hy.wym, "'", "''") & "',0,'" & hf_class.shiqu_time() & "');select last_insert_rowid()"
            clid = ExecuteScalar(strSql)
            If HostList.Count > 0 Then
                Dim tc = New jswj_TasksClass_Server(Forms)
                Dim t As New Thread(AddressOf tc.send_bqxxfile_id)
                t.Start(clid)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Posts nn and lx for the current hy.user and hy.pass to gjym. A numeric reply is kept as the
    ''' feedback id and replaced by a localized message. When lx is "1", log_close runs first, then
    ''' esys.dll from the current directory is uploaded with that id. The check still works after
    ''' encoding, because "1" URL-encodes to itself.
    ''' </summary>
    Public Shared Function UpLoad_Yjfk(ByVal nn As String, ByVal lx As String) As String
        Dim strResponse As String = ""
        Dim strurl As String = ""
        Dim zh As String = hy.user
        Dim mm As String = hy.pass
        Dim strParm As String = ""
        Dim str_yjid As String = ""
        Dim encoding As Text.Encoding
        Try
            nn = HttpUtility.UrlEncode(nn, System.Text.Encoding.GetEncoding("gb2312"))
            zh = HttpUtility.UrlEncode(zh, System.Text.Encoding.GetEncoding("gb2312"))
            mm = HttpUtility.UrlEncode(mm, System.Text.Encoding.GetEncoding("gb2312"))
            lx = HttpUtility.UrlEncode(lx, System.Text.Encoding.GetEncoding("gb2312"))
            strurl = http & gjym & "/F12300_JZ/phone_yjfk.aspx"
            strParm = "zh=" & zh & "&mm=" & mm & "&nn=" & nn & "&lx=" & lx
            encoding = System.Text.Encoding.GetEncoding("gb2312")
            Dim postData As Byte() = encoding.GetBytes(strParm)
            Dim request As System.Net.HttpWebRequest = System.Net.WebRequest.Create(strurl)
            If request Is Nothing Then
                strResponse = language.GetString("clsdb_str5") & strurl
                Return strResponse
            End If
            request.UserAgent = sUserAgent
            request.ContentType = sContentType
            request.Method = "POST"
            request.ContentLength = postData.Length
            Dim requestStream As Stream = request.GetRequestStream()
            requestStream.Write(postData, 0, postData.Length)
            requestStream.Close()
            Dim responseStream As Stream = request.GetResponse().GetResponseStream()

            Dim responseReader As StreamReader = New StreamReader(responseStream, Text.Encoding.GetEncoding("gb2312"))
            strResponse = responseReader.ReadToEnd()
            responseReader.Close()
            responseStream.Close()
            Dim sql As String = ""
            Select Case strResponse
                Case ""
                    strResponse = language.GetString("clsdb_str6")
                Case "-1"
                    strResponse = language.GetString("clsdb_str7")
                Case "-2"
                    strResponse = language.GetString("clsdb_str8")
                Case Else
                    If IsNumeric(strResponse) Then '返回反馈ID
                        str_yjid = strResponse
                        strResponse = language.GetString("clsdb_str23")
                    End If
            End Select

            If lx = "1" Then '如果包含日志文件，上传日志文件,包含数据库
                Dim strFilePath As String = ""
                log_close()
                strFilePath = IO.Path.Combine(System.Environment.CurrentDirectory.ToString, "esys.dll")
                Dim fileinfo_zip As New FileInfo(strFilePath)
                If File.Exists(strFilePath) Then
                    strFilePath = fileinfo_zip.FullName
                    Dim sReturn As String = Up_yjfk_wj(str_yjid, strFilePath)
                End If
            End If
            Return strResponse
        Catch ex As Exception
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Same multipart flow as Up_wj, sending hy.user, hy.pass and yjid to the gjym host. Returns ""
    ''' when the file does not exist, the byte-per-character reply text on success, or the exception
    ''' message if the upload throws.
    ''' </summary>
    Public Shared Function Up_yjfk_wj(ByVal yjid As String, ByVal wjmc As String) As String ' 上传文件
        Dim zh As String = hy.user
        Dim mm As String = hy.pass
        If File.Exists(wjmc) Then
            Dim up As New upload_dll.MultiPartUpLoad(http & gjym & "/F12300_JZ/phone_yjfk_file.aspx")
            up.WriteTextItem("zh", zh)
            up.WriteTextItem2("mm", mm)
            up.WriteTextItem3("yjid", yjid)
            up.WriteFile("File1", wjmc)
            Try
                Dim strResult As Byte()
                strResult = up.UpLoad()
                Dim s As String = ""
                Dim i As Long
                For i = 0 To UBound(strResult, 1)
                    s = s & Chr(CInt(strResult(i)))
                Next

                Return s
            Catch ex As Exception
                Return ex.Message
            End Try
        End If
        Return ""
    End Function
    ''' <summary>
    ''' Builds base\sjml\ml, creating each level if it is missing, and returns it with a trailing
    ''' separator. For example, with base "file", sjml "a" and ml "b" the result is "file\a\b\". The
    ''' base is GlobalPort.currentDirectory, or the relative "file" when that value is empty. A
    ''' rooted sjml or ml replaces everything before it, because Path.Combine drops the earlier
    ''' parts.
    ''' </summary>
    Public Shared Function savepath(ByVal sjml As String, ByVal ml As String) As String
        Dim url As String = ""
        Dim currentDirectory As String
        If String.IsNullOrEmpty(GlobalPort.currentDirectory) Then '1.1下添加，日志信息定位到当前目录，不再file目录
            currentDirectory = "file"
        Else
            currentDirectory = GlobalPort.currentDirectory
        End If
        jcml(currentDirectory)
        url = IO.Path.Combine(currentDirectory, sjml)
        jcml(url)
        url = IO.Path.Combine(url, ml)
        jcml(url)
        url = url & IO.Path.DirectorySeparatorChar
        Return url
    End Function

End Class
