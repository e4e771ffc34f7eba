Imports System.IO
Imports System.Data.SQLite

''' <summary>
''' This PC's own settings, kept in the table xtsz of System.red.dll, and the state shared by the servers.
''' </summary>
Public Module GlobalPort
    Public name As String
    Public Port As Integer
    Public udpPort As Integer
    Public pass As String = ""
    ' Appended to every pairing code by hf_class.sjjc_md5; the phone app appends the same key.
    Public mdkey As String = "BackupAlbum"
    Public sbwym As String
    Public currentDirectory As String
    ' Form1.hqip fills these with this PC's private addresses; an unfilled one stays empty.
    Public wdip As String = ""
    Public wdip1 As String = ""
    Public wdip2 As String = ""
    Public datesj As Date = Now
    ' No transfer yet, so the busy picture stays off.
    Public dhtime As Date = Now.AddMinutes(-1)
    Public writelog As Integer = 0
    Public writetime As Date
    Public Port_xx As Integer = 7080
    Public logNumber As Long
    Public crsj As Integer
    Private logWriter As StreamWriter
    Private consoleOut As TextWriter

    ''' <summary>
    ''' Reads the settings; the first start takes the machine's name, a new sbwym, the ports 7070 (TCP) and
    ''' 7071 (UDP), no password and the folder "file" under the current folder, and keeps them.
    ''' </summary>
    Public Sub loadxt()
        Dim reader As SQLiteDataReader = clsDb.ExecuteReader("select * from xtsz")
        If reader.Read Then
            name = reader("name").ToString
            sbwym = reader("sbwym").ToString
            Port = CInt(reader("port"))
            udpPort = CInt(reader("udpport"))
            pass = reader("pass").ToString
            currentDirectory = reader("ml").ToString
            reader.Close()
        Else
            reader.Close()
            name = Environment.MachineName
            sbwym = Guid.NewGuid.ToString("N")
            Port = 7070
            udpPort = 7071
            currentDirectory = Path.GetFullPath("file")
            xt_sql("insert into xtsz(name,sbwym,port,udpport,pass,ml) values(@p0,@p1,@p2,@p3,@p4,@p5)", name, sbwym, Port, udpPort, pass, currentDirectory)
        End If
        clsDb.jcml(currentDirectory)
    End Sub

    Public Sub setml(ByVal ml As String)
        currentDirectory = ml
        xt_sql("update xtsz set ml=@p0", ml)
    End Sub

    ''' <summary>
    ''' Runs one statement on System.red.dll with the values bound to @p0, @p1, … in order.
    ''' </summary>
    Public Sub xt_sql(ByVal sql As String, ByVal ParamArray values() As Object)
        Using conn As New SQLiteConnection(clsDb.ConnectionString)
            conn.Open()
            Using cmd As SQLiteCommand = conn.CreateCommand
                cmd.CommandText = sql
                For i As Integer = 0 To values.Length - 1
                    cmd.Parameters.AddWithValue("@p" & i, values(i))
                Next
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Sends the console, and so clsDb.log_sc, to esys.dll in the current folder until log_close.
    ''' </summary>
    Public Sub log_open()
        If logWriter IsNot Nothing Then Exit Sub
        consoleOut = Console.Out
        logWriter = New StreamWriter(Path.Combine(Environment.CurrentDirectory, "esys.dll"), False)
        Console.SetOut(TextWriter.Synchronized(logWriter))
    End Sub

    Public Sub log_close()
        If logWriter Is Nothing Then Exit Sub
        Console.SetOut(consoleOut)
        logWriter.Close()
        logWriter = Nothing
    End Sub
End Module

Public Module GlobalHy
    ' This PC has no account on the web service: the feedback goes with an empty one.
    Public hy As New hy_data With {.user = "", .pass = ""}
    Public xzsj_js As Date

    Public Sub setwz(ByVal wz As String)
        hy.wz = wz
    End Sub

    ''' <summary>
    ''' This PC's own address, which the servers compare with a sender's.
    ''' </summary>
    Public Sub setip(ByVal ip As String)
        hy.ip = ip
    End Sub

    Public Sub clear()
        hy = New hy_data With {.user = "", .pass = ""}
    End Sub
End Module
