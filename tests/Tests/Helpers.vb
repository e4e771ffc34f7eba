Imports System.Diagnostics
Imports System.Net.Sockets

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' What the tests share: a fresh copy of the shipped database, the web-service stand-in and other programs run
''' under Mono.
''' </summary>
Public Module Helpers
    Public ReadOnly Output As String = AppDomain.CurrentDomain.BaseDirectory
    Public ReadOnly Root As String = Path.GetFullPath(Path.Combine(Output, "..", "..", "..", "..", ".."))
    Private ReadOnly systemProxy As IWebProxy = WebRequest.DefaultWebProxy

    ''' <summary>
    ''' clsDb finds System.red.dll beside the running program, which here is the test host, so the tests point
    ''' it at a copy in a new folder, which the result names.
    ''' </summary>
    Public Function FreshDatabase() As String
        Dim dir As String = Path.Combine(Path.GetTempPath(), "albumbackup-" & Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(dir)
        File.Copy(Path.Combine(Output, "System.red.dll"), Path.Combine(dir, "System.red.dll"))
        clsDb.ConnectionString = "Data Source=" & Path.Combine(dir, "System.red.dll") & ";New=False;Version=3;datetimeformat=CurrentCulture"
        Globalsblist.sbList.Clear()
        GlobalVariables.HostList.Clear()
        Global_language.csh()
        Return dir
    End Function

    Public Function FreePort() As Integer
        Dim l As New TcpListener(IPAddress.Loopback, 0)
        l.Start()
        Dim p As Integer = CType(l.LocalEndpoint, IPEndPoint).Port
        l.Stop()
        Return p
    End Function

    ''' <summary>
    ''' Starts a program under Mono; its output is read when it ends (WaitFor).
    ''' </summary>
    Public Function Start(ByVal exe As String, ByVal args As String, ByVal folder As String, Optional ByVal env As Dictionary(Of String, String) = Nothing, Optional ByVal netns As String = Nothing, Optional ByVal runtime As String = "mono") As Process
        Dim psi As New ProcessStartInfo(If(netns Is Nothing, runtime, "ip"), If(netns Is Nothing, "", "netns exec " & netns & " " & runtime & " ") & """" & exe & """ " & args)
        psi.WorkingDirectory = folder
        psi.UseShellExecute = False
        psi.RedirectStandardOutput = True
        psi.RedirectStandardError = True
        psi.RedirectStandardInput = True
        If env IsNot Nothing Then
            For Each kv In env
                psi.EnvironmentVariables(kv.Key) = kv.Value
            Next
        End If
        Dim p As Process = Process.Start(psi)
        p.StandardInput.Close()
        Return p
    End Function

    ' The namespaces of stubs/netns.sh, made ("up") or removed ("down"); making them needs root.
    Public Sub Namespaces(ByVal command As String)
        Process.Start("bash", """" & Path.Combine(Root, "stubs", "netns.sh") & """ " & command).WaitForExit()
    End Sub

    ' A copy of the built programs in a new folder, which the result names.
    Public Function ProgramCopy(ByVal name As String) As String
        Dim folder As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), name & "-" & Guid.NewGuid.ToString("N"))).FullName
        For Each file As String In Directory.GetFiles(Output)
            IO.File.Copy(file, Path.Combine(folder, Path.GetFileName(file)))
        Next
        Return folder
    End Function

    Public Function WaitFor(ByVal p As Process, ByVal seconds As Integer) As String
        Dim err = p.StandardError.ReadToEndAsync()
        Dim out = p.StandardOutput.ReadToEndAsync()
        If Not p.WaitForExit(seconds * 1000) Then p.Kill()
        p.WaitForExit()
        Return out.Result & err.Result
    End Function

    ''' <summary>
    ''' The web-service stand-in on a free port of this machine, answering the version given and serving the
    ''' file given as the new Albumbackup.exe; what it receives lands in Store.
    ''' </summary>
    Public Class Service
        Implements IDisposable
        Public ReadOnly Port As Integer = FreePort()
        Public ReadOnly Store As String = Path.Combine(Path.GetTempPath(), "service-" & Guid.NewGuid.ToString("N"))
        Private ReadOnly program As Process

        Public Sub New(ByVal version As String, Optional ByVal newExe As String = "none")
            program = Start(Path.Combine(Output, "webservice.exe"), Port & " """ & version & """ """ & newExe & """ """ & Store & """", Output)
            For i As Integer = 1 To 50
                Try
                    Using c As New TcpClient("127.0.0.1", Port)
                    End Using
                    Exit For
                Catch ex As SocketException
                    Threading.Thread.Sleep(100)
                End Try
            Next
        End Sub

        ' What a program started with http_proxy pointing here sends to the web host.
        Public ReadOnly Property Proxy As String
            Get
                Return "http://127.0.0.1:" & Port
            End Get
        End Property

        ' The requests of the program's own code in this process go to the stand-in until Dispose.
        Public Sub UseAsProxy()
            WebRequest.DefaultWebProxy = New WebProxy(Proxy)
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            WebRequest.DefaultWebProxy = systemProxy
            program.Kill()
        End Sub
    End Class
End Module
