Imports System.Data.Sql
Imports System.Data.SqlClient
Imports System.Data.SQLite


Public Class TasksClass_sql
    Friend sql As String
    Private Const sUserAgent As String = "Mozilla/4.0 (compatible; MSIE 7.0; Windows NT 5.2; .NET CLR 1.1.4322; .NET CLR 2.0.50727)"
    Private Const sContentType As String = "application/x-www-form-urlencoded"
    Private Const sRequestEncoding As String = "gb2312"
    Private Const sResponseEncoding As String = "gb2312"
    Public Const SND_SYNC = &H0
    Public Const SND_ASYNC = &H1
    Public Const SND_FILENAME = &H20000
    Public Const SND_RESOURCE = &H40004

    Public Declare Auto Function PlaySound Lib "winmm.dll" (ByVal name As String, ByVal hmod As Integer, ByVal flags As Integer) As Integer

    Private Shared AppPath As New System.Text.StringBuilder()
    ''' <summary>
    ''' Formatting "{0}\{1}" with an empty second value leaves the executable directory plus a
    ''' trailing backslash. For example, C:\App gives C:\App\System.rec.dll.
    ''' </summary>
    Private Shared DBName As String = AppPath.Append(String.Format("{0}\{1}", System.IO.Path.GetDirectoryName(Application.ExecutablePath), "")).ToString + "System.rec.dll"
    ''' <summary>
    ''' New=False opens an existing SQLite file rather than creating a new one.
    ''' </summary>
    Public Shared ConnectionString As String = "Data Source=" + DBName + ";New=False;Version=3"


    ''' <summary>
    ''' Runs the text in the sql field as one non-query command. The Finally closes and disposes
    ''' even when the command throws. An exception from Open propagates before the Try is entered.
    ''' </summary>
    Public Sub ExecuteNonQuery()
        Dim mycn As New SQLiteConnection()
        Dim mycm As New SQLiteCommand()
        mycn.ConnectionString = ConnectionString
        mycn.Open()
        mycm = mycn.CreateCommand
        mycm.CommandText = sql
        Try
            mycm.ExecuteNonQuery()
        Finally
            mycn.Close()
            mycm.Dispose()
            mycn.Dispose()
        End Try
    End Sub

End Class
