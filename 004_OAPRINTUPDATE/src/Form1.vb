Imports System.Runtime.InteropServices.Marshal
Imports System.IO


Public Class Form1

    Private sql As String
    Private reader As System.Data.OleDb.OleDbDataReader
    ''' <summary>
    ''' Version number of the running program, read from the first command-line argument; it stays 0
    ''' when no argument is given, so any positive server version counts as newer.
    ''' </summary>
    Private myver As Integer
 
    ''' <summary>
    ''' Runs the designer-created default instance, so the Form1 object exposed by My.Forms is the
    ''' one that handles Load and the button click.
    ''' </summary>
    Public Overloads Shared Sub Main()
        Application.Run(My.Forms.Form1)
    End Sub

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    Dim url As String = "http://www.update-host.example/service/albumbackup_CheckVer.asmx?wsdl"
    ''' <summary>
    ''' Download address, the final executable name and the temporary name the download is saved
    ''' under; after a complete download the temporary file is renamed to the executable name in the
    ''' current directory.
    ''' </summary>
    Dim cxUrl As String = "http://www.update-host.example/soft_update/Albumbackup.exe"
    Dim cxname As String = "Albumbackup.exe"
    Dim filename As String = "Albumbackup.rar"

    ''' <summary>
    ''' Loads the language resources first, because every message below reads from language. It then
    ''' hides the progress controls until a download starts and asks the service for the latest
    ''' version. The program closes if the answer is empty, not numeric or the call fails, or if the
    ''' local version is not older.
    ''' </summary>
    Private Sub Form1_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Call csh()
        ProgressBar1.Visible = False
        lblZt.Visible = False
        Label2.Visible = False
        ComboBox1.SelectedIndex = 0


        Dim argsArray As String()
        argsArray = Environment.GetCommandLineArgs()
        '获取参数 
        If argsArray.Length > 1 Then
            myver = argsArray(1)
        End If
        ' The service call is authorised with the MD5 hex string that GETMD5 derives from a fixed
        ' seed.
        Dim auth As String = GETMD5("syronor.net")
        Dim ws As New CheckVer.albumbackup_CheckVer
        ws.Url = url
        Dim str As String
        Dim sVer As Integer
        Try
            str = ws.Check_Ver(auth)
            If str = "" Then
                MessageBox.Show(language.GetString("String1"), language.GetString("String2"), MessageBoxButtons.OK, MessageBoxIcon.Information)
                Application.Exit()
                Dispose()
                Exit Sub
            Else
                If IsNumeric(str) Then
                    sVer = str
                Else
                    MessageBox.Show(language.GetString("String1"), language.GetString("String2"), MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Application.Exit()
                    Dispose()
                    Exit Sub
                End If
            End If
        Catch ex As Exception
            MessageBox.Show(language.GetString("String3") & ex.ToString, language.GetString("String2"), MessageBoxButtons.OK, MessageBoxIcon.Information)
            Application.Exit()
            Dispose()
            Exit Sub
        End Try
        ' For example, myver 5 and sVer 6 keep the form open for downloading, while myver 6 and
        ' sVer 6 show the up-to-date message and exit.
        If (myver >= sVer) Then
            MessageBox.Show(language.GetString("String4"), language.GetString("String2"), MessageBoxButtons.OK, MessageBoxIcon.Information)
            Application.Exit()
            Dispose()
            Exit Sub
        End If
    End Sub

    ''' <summary>
    ''' Downloads into the temporary file. The old executable is replaced only when the helper
    ''' returns "1" and the progress bar has reached its maximum; the new one is then offered for
    ''' starting. Any other outcome deletes the partial file and exits.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Button1.Enabled = False
        Dim url As String
        Dim zt As String
        ' Both list choices select the same download address.
        Select Case ComboBox1.SelectedIndex()
            Case 0
                url = cxUrl
            Case 1
                url = cxUrl
        End Select
        ProgressBar1.Visible = True
        lblZt.Visible = True
        Label2.Visible = True
        ' Enlarges the form so the progress controls that were just made visible fit.
        Me.Height = 228
        Try
            zt = downfile.update.DownFile(url, filename, ProgressBar1)
        Catch
            MessageBox.Show(language.GetString("String5"), language.GetString("String2"), MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
        If zt = "1" And ProgressBar1.Value = ProgressBar1.Maximum Then
            ' The old executable is deleted first because Rename fails when the target name
            ' already exists.
            If File.Exists(Path.Combine(Directory.GetCurrentDirectory, cxname)) Then
                File.Delete(Path.Combine(Directory.GetCurrentDirectory, cxname))
            End If
            If File.Exists(Path.Combine(Directory.GetCurrentDirectory, filename)) Then
                Rename(Path.Combine(Directory.GetCurrentDirectory, filename), Path.Combine(Directory.GetCurrentDirectory, cxname)) '↓重命名文件
            End If
            lblZt.Text = language.GetString("String6")
            If MessageBox.Show(language.GetString("String6"), language.GetString("String2"), MessageBoxButtons.OK, MessageBoxIcon.Information) = DialogResult.OK Then
                If File.Exists(Path.Combine(Directory.GetCurrentDirectory, cxname)) Then
                    System.Diagnostics.Process.Start(Path.Combine(Directory.GetCurrentDirectory, cxname))
                End If
                Dispose()
                Application.Exit()
            End If
        Else
            If File.Exists(Path.Combine(Directory.GetCurrentDirectory, filename)) Then
                File.Delete(Path.Combine(Directory.GetCurrentDirectory, filename))
            End If

            MessageBox.Show(language.GetString("String8"), language.GetString("String2"), MessageBoxButtons.OK, MessageBoxIcon.Information)
            lblZt.Text = language.GetString("String7")
            Application.Exit()
        End If
    End Sub

    ''' <summary>
    ''' Opens a Jet OLE DB connection to a database file in the application folder and returns a
    ''' reader that closes the connection when the reader is closed, so the caller owns it. On a
    ''' command error the connection is closed, the error is shown and Nothing is returned.
    ''' </summary>
    Public Shared Function ExecuteReader(ByVal sql As String) As System.Data.OleDb.OleDbDataReader
        Dim strCn As String = "provider=microsoft.jet.oledb.4.0;data source=" & AppDomain.CurrentDomain.BaseDirectory.ToString & "SYRONOR.dll"
        Dim cn As New System.Data.OleDb.OleDbConnection(strCn)
        Dim cmd As New System.Data.OleDb.OleDbCommand(sql, cn)
        cn.Open()
        Try
            Return cmd.ExecuteReader(CommandBehavior.CloseConnection)
        Catch ex As Exception
            cn.Close()
            MessageBox.Show(language.GetString("String9") & vbCrLf & ex.ToString, language.GetString("String2"), MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Function
        Finally
            cmd.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Appends a fixed suffix to the input, encodes it as GB2312 and hashes it with MD5, giving 32
    ''' lowercase hex characters, two per byte.
    ''' </summary>
    Public Shared Function GETMD5(ByVal s As String) As String
        Dim md5 As System.Security.Cryptography.MD5 = New System.Security.Cryptography.MD5CryptoServiceProvider
        Dim hash As Text.StringBuilder = New System.Text.StringBuilder(32)
        s = s + "(#$%)"
        Dim md5byte As Byte() = md5.ComputeHash(System.Text.Encoding.GetEncoding("gb2312").GetBytes(s))
        For i As Integer = 0 To md5byte.Length - 1
            ' ToString("x") gives one digit for bytes below 16, for example 10 becomes "a", so
            ' PadLeft turns it into "0a" and keeps every byte at two characters.
            hash.Append(md5byte(i).ToString("x").PadLeft(2, "0"))
        Next
        GETMD5 = hash.ToString
    End Function
End Class
