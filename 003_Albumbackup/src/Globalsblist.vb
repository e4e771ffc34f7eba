''' <summary>
''' Keeps an in-memory list of devices keyed by the wym string, mirrored in a sblist database table.
''' AddOrUpdateSb fills or refreshes entries in memory only. Each set method changes one field on a
''' device already in the list, then writes that column with an UPDATE. delsb removes the database
''' row and the list entry together. Every lookup takes the first entry whose wym matches, and
''' getters return an empty string when there is none.
''' </summary>
Public Class hy_data
    Property shbid As String
    Property hyid As String
    Property user As String
    Property pass As String
    Property tb As String
    Property ip As String
    Property wz As String
    Property wym As String
    Property tbsz As String
End Class


Public Module Globalsblist
    ''' <summary>
    ''' Shared list scanned linearly by every method below; it is read and written without any
    ''' locking.
    ''' </summary>
    Public sbList As New List(Of SBInfo)

    ''' <summary>
    ''' Doubles every single quote so a value stays inside a quoted SQL literal, e.g. O'Neil becomes
    ''' O''Neil.
    ''' </summary>
    Private Function SqlText(value As String) As String
        Return Replace(value, "'", "''")
    End Function

    ''' <summary>
    ''' Changes only the in-memory list and writes nothing to the database. It updates an existing
    ''' entry instead of adding one, which keeps wym unique among entries added here.
    ''' </summary>
    Public Sub AddOrUpdateSb(name As String, wym As String, zcsj As String, zpgxsj As String, spgxsj As String, lxsj As String, ip As String, port As String)
        Dim existingSb = sbList.FirstOrDefault(Function(host) host.wym = wym)

        If existingSb IsNot Nothing Then
            ' 如果设备已存在，更新信息
            existingSb.name = name
            existingSb.wym = wym
            existingSb.zcsj = zcsj
            existingSb.spgxsj = spgxsj
            existingSb.zpgxsj = zpgxsj
            existingSb.lxsj = lxsj
            existingSb.ip = ip
            existingSb.port = port
        Else
            ' 如果设备不存在，添加新设备
            sbList.Add(New SBInfo(name, wym, zcsj, zpgxsj, spgxsj, lxsj, ip, port))
        End If
    End Sub

    ''' <summary>
    ''' Returns an empty string for an unknown wym, as all getters here do, so callers should use
    ''' issblist to tell a missing device from an empty field.
    ''' </summary>
    Public Function getname(wym As String) As String
        Dim host = sbList.FirstOrDefault(Function(h) h.wym = wym)
        If host IsNot Nothing Then
            Return host.name
        End If
        Return ""
    End Function

    ''' <summary>
    ''' Does nothing for an unknown wym. Otherwise it deletes the database row first, then calls
    ''' GlobalVariables.Removewym, then drops the entry from the list.
    ''' </summary>
    Public Sub delsb(wym As String)
        Dim existingsb = sbList.FirstOrDefault(Function(host) host.wym = wym)
        If existingsb IsNot Nothing Then
            Dim sql As String = "delete from sblist  where wym='" & SqlText(existingsb.wym) & "'"
            clsDb.ExecuteNonQuery(sql)
            GlobalVariables.Removewym(existingsb.wym)
            sbList.Remove(existingsb)
        End If
    End Sub

    Public Function getzpgxsj(wym As String) As String
        Dim host = sbList.FirstOrDefault(Function(h) h.wym = wym)
        If host IsNot Nothing Then
            Return host.zpgxsj
        End If
        Return ""
    End Function
    Public Function getspgxsj(wym As String) As String
        Dim host = sbList.FirstOrDefault(Function(h) h.wym = wym)
        If host IsNot Nothing Then
            Return host.spgxsj
        End If
        Return ""
    End Function
    Public Function issblist(wym As String) As Boolean
        Dim host = sbList.FirstOrDefault(Function(h) h.wym = wym)
        If host IsNot Nothing Then
            Return True
        End If
        Return False
    End Function
    ''' <summary>
    ''' Setters update the list entry and then the matching sblist column. For a wym not in the
    ''' list, neither is touched, even if a row for it exists in the table.
    ''' </summary>
    Public Sub setzpgxsj(wym As String, zpgxsj As String)
        Dim host = sbList.FirstOrDefault(Function(h) h.wym = wym)
        If host IsNot Nothing Then
            host.zpgxsj = zpgxsj
            Dim sqlstr As String = "update sblist set zpgxsj='" & SqlText(zpgxsj) & "' where wym='" & SqlText(wym) & "'"
            clsDb.ExecuteNonQuery(sqlstr)
        End If
    End Sub
    Public Sub setspgxsj(wym As String, spgxsj As String)
        Dim host = sbList.FirstOrDefault(Function(h) h.wym = wym)
        If host IsNot Nothing Then
            host.spgxsj = spgxsj
            Dim sqlstr As String = "update sblist set spgxsj='" & SqlText(spgxsj) & "' where wym='" & SqlText(wym) & "'"
            clsDb.ExecuteNonQuery(sqlstr)
        End If
    End Sub
    Public Sub setlxsj(wym As String)
        Dim host = sbList.FirstOrDefault(Function(h) h.wym = wym)
        If host IsNot Nothing Then
            host.lxsj = Now()
            ' The list gets the local clock time from Now(), while the stored value is computed by
            ' the database's datetime('now'), so the two are separate readings.
            Dim sqlstr As String = "update sblist set lxsj=datetime('now') where wym='" & SqlText(wym) & "'"
            clsDb.ExecuteNonQuery(sqlstr)
        End If
    End Sub
    Public Function getlxsj(wym As String) As String
        Dim host = sbList.FirstOrDefault(Function(h) h.wym = wym)
        If host IsNot Nothing Then
            Return host.lxsj
        End If
        Return ""
    End Function
    Public Sub setip(wym As String, ip As String)
        Dim host = sbList.FirstOrDefault(Function(h) h.wym = wym)
        If host IsNot Nothing Then
            host.ip = ip
            Dim sqlstr As String = "update sblist set ip='" & SqlText(ip) & "' where wym='" & SqlText(wym) & "'"
            clsDb.ExecuteNonQuery(sqlstr)
        End If
    End Sub
    ''' <summary>
    ''' dk is the new port value; it is stored as given, with no check that it is numeric.
    ''' </summary>
    Public Sub setport(wym As String, dk As String)
        Dim host = sbList.FirstOrDefault(Function(h) h.wym = wym)
        If host IsNot Nothing Then
            host.port = dk
            Dim sqlstr As String = "update sblist set port='" & SqlText(dk) & "' where wym='" & SqlText(wym) & "'"
            clsDb.ExecuteNonQuery(sqlstr)
        End If
    End Sub

    Public Function getport(wym As String) As String
        Dim host = sbList.FirstOrDefault(Function(h) h.wym = wym)
        If host IsNot Nothing Then
            Return host.port
        End If
        Return ""
    End Function

    Public Sub setname(wym As String, name As String)
        Dim host = sbList.FirstOrDefault(Function(h) h.wym = wym)
        If host IsNot Nothing Then
            host.name = name
            Dim sqlstr As String = "update sblist set name='" & SqlText(name) & "' where wym='" & SqlText(wym) & "'"
            clsDb.ExecuteNonQuery(sqlstr)
        End If
    End Sub
    Public Function getip(wym As String) As String
        Dim host = sbList.FirstOrDefault(Function(h) h.wym = wym)
        If host IsNot Nothing Then
            Return host.ip
        End If
        Return ""
    End Function
End Module
