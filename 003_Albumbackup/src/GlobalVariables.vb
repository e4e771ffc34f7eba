Imports System.Net
Imports System.Net.Sockets

''' <summary>
''' The web service's address, and the phones now connected with the ports on both sides.
''' </summary>
Public Class GlobalVariables
    Public Shared http As String = "http://"
    Public Shared gjym As String = "www.update-host.example"
    Public Shared jsbmc As String
    Public Shared HostList As New List(Of HostInfo)

    ''' <summary>
    ''' Fields 2, 3, 4, 5, 7 and 8 of a registration. A new phone gets two free ports of this PC and, if it
    ''' is not yet in the device list, a row in sblist; a known phone keeps its ports.
    ''' </summary>
    Public Shared Sub AddOrUpdateHost(ByVal name As String, ByVal ip As String, ByVal zt As Integer, ByVal wym As String, ByVal dfdk As String, ByVal lx As String, ByVal dfdk_cswj As String)
        Dim host As HostInfo = AddOrUpdateHost_gb(name, ip, zt, wym, dfdk_cswj)
        host.dfdk = Val(dfdk)
        If Globalsblist.issblist(wym) Then
            Globalsblist.setport(wym, dfdk)
        Else
            Dim sj As String = Now.ToString("yyyy-MM-dd HH:mm:ss")
            xt_sql("insert into sblist(name,wym,zcsj,zpgxsj,spgxsj,lxsj,ip,port) values(@p0,@p1,@p2,'','',@p2,@p3,@p4)", name, wym, sj, ip, dfdk)
            Globalsblist.AddOrUpdateSb(name, wym, sj, "", "", sj, ip, dfdk)
        End If
    End Sub

    ''' <summary>
    ''' Fields 2, 3, 4 and 8 of a registration over UDP: the phone's name, address and file port.
    ''' </summary>
    Public Shared Function AddOrUpdateHost_gb(ByVal name As String, ByVal ip As String, ByVal zt As Integer, ByVal wym As String, ByVal dfdk_cswj As String) As HostInfo
        Dim host As HostInfo = ByWym(wym)
        If host Is Nothing Then
            host = New HostInfo With {.wym = wym, .wddk = portcswj_find(), .wddk_cswj = portcswj_find()}
            HostList.Add(host)
        End If
        host.Name = name
        host.IP = ip
        host.dfdk_cswj = dfdk_cswj
        Globalsblist.setip(wym, ip)
        Globalsblist.setlxsj(wym)
        Return host
    End Function

    Private Shared Function ByWym(ByVal wym As String) As HostInfo
        Return HostList.FirstOrDefault(Function(h) h.wym = wym)
    End Function

    Private Shared Function ByIp(ByVal ip As String) As HostInfo
        Return HostList.FirstOrDefault(Function(h) h.IP = ip)
    End Function

    Public Shared Function getwym(ByVal ip As String) As String
        Dim host As HostInfo = ByIp(ip)
        Return If(host Is Nothing, "", host.wym)
    End Function

    Public Shared Function getwddk(ByVal wym As String) As Integer
        Dim host As HostInfo = ByWym(wym)
        Return If(host Is Nothing, 0, host.wddk)
    End Function

    Public Shared Function getwddk_cswj(ByVal wym As String) As Integer
        Dim host As HostInfo = ByWym(wym)
        Return If(host Is Nothing, 0, host.wddk_cswj)
    End Function

    Public Shared Function getdfdk(ByVal ip As String) As Integer
        Dim host As HostInfo = ByIp(ip)
        Return If(host Is Nothing, 0, host.dfdk)
    End Function

    Public Shared Function getdfdk_cswj(ByVal ip As String) As String
        Dim host As HostInfo = ByIp(ip)
        Return If(host Is Nothing, "", host.dfdk_cswj)
    End Function

    Public Shared Function getip(ByVal wym As String) As String
        Dim host As HostInfo = ByWym(wym)
        Return If(host Is Nothing, "", host.IP)
    End Function

    Public Shared Function getname(ByVal wym As String) As String
        Dim host As HostInfo = ByWym(wym)
        Return If(host Is Nothing, "", host.Name)
    End Function

    Public Shared Sub RemoveIp(ByVal ip As String)
        HostList.RemoveAll(Function(h) h.IP = ip)
    End Sub

    Public Shared Sub Removewym(ByVal wym As String)
        HostList.RemoveAll(Function(h) h.wym = wym)
    End Sub

    ''' <summary>
    ''' The next port above GlobalPort.Port_xx that nothing on this PC listens on.
    ''' </summary>
    Public Shared Function portcswj_find() As Integer
        Port_xx += 1
        While hf_class.IsPortInUse(Port_xx)
            Port_xx += 1
        End While
        Return Port_xx
    End Function
End Class

Public Class HostInfo
    Public Name As String
    Public IP As String
    Public wym As String
    ' This PC's ports for the phone: the jswj server and the TasksClass_Server.
    Public wddk As Integer
    Public wddk_cswj As Integer
    ' The phone's ports: its messages and its files.
    Public dfdk As Integer
    Public dfdk_cswj As String
End Class

Public Class SBInfo
    Public name As String
    Public wym As String
    Public zcsj As String
    Public zpgxsj As String
    Public spgxsj As String
    Public lxsj As String
    Public ip As String
    Public port As String

    Public Sub New(ByVal name As String, ByVal wym As String, ByVal zcsj As String, ByVal zpgxsj As String, ByVal spgxsj As String, ByVal lxsj As String, ByVal ip As String, ByVal port As String)
        Me.name = name
        Me.wym = wym
        Me.zcsj = zcsj
        Me.zpgxsj = zpgxsj
        Me.spgxsj = spgxsj
        Me.lxsj = lxsj
        Me.ip = ip
        Me.port = port
    End Sub
End Class

Public Class ipmessage
    Public ip As String
    Public message As String
    Public lx As Integer

    Public Sub New(ByVal ip As String, ByVal message As String, ByVal lx As Integer)
        Me.ip = ip
        Me.message = message
        Me.lx = lx
    End Sub
End Class

''' <summary>
''' A file announced in parts; lx holds whether it is split.
''' </summary>
Public Class WorkerArgs
    Public wjmc As String
    Public sl As Integer
    Public lx As Integer
    Public size As Integer
    Public size2 As Integer
    Public ip As String
    Public ml As String
    Public wym As String

    Public Sub New(ByVal wjmc As String, ByVal sl As Integer, ByVal wjfg As Integer, ByVal size As Integer, ByVal size2 As Integer, ByVal ip As String, ByVal ml As String, ByVal wym As String)
        Me.wjmc = wjmc
        Me.sl = sl
        Me.lx = wjfg
        Me.size = size
        Me.size2 = size2
        Me.ip = ip
        Me.ml = ml
        Me.wym = wym
    End Sub
End Class

''' <summary>
''' A file announced whole; message holds its name.
''' </summary>
Public Class WorkerArgs_dwj
    Public ip As String
    Public message As String
    Public size As Integer
    Public ml As String
    Public wym As String
    Public serverPort_wj As Integer

    Public Sub New(ByVal ip As String, ByVal wjmc As String, ByVal size As Integer, ByVal size2 As Integer, ByVal ml As String, ByVal wym As String, ByVal serverPort_wj As Integer)
        Me.ip = ip
        Me.message = wjmc
        Me.size = size
        Me.ml = ml
        Me.wym = wym
        Me.serverPort_wj = serverPort_wj
    End Sub
End Class
