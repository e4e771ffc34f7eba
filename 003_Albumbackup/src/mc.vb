''' <summary>
''' Renames this computer: the name that the title, the QR code and the registration sent to phones show.
''' </summary>
Public Class mc
    Inherits Form

    Friend WithEvents Label1 As New Label
    Friend WithEvents TextBox1 As New TextBox
    Friend WithEvents Button1 As New Button

    Public Sub New()
        Me.Text = language.GetString("mc_a1")
        Me.ClientSize = New Size(320, 90)
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.StartPosition = FormStartPosition.CenterScreen
        Label1.Text = language.GetString("mc_a2")
        Button1.Text = language.GetString("mc_a3")
        Me.AcceptButton = Button1
        Label1.SetBounds(12, 15, 90, 20)
        TextBox1.SetBounds(105, 12, 200, 22)
        Button1.SetBounds(230, 50, 75, 26)
        Me.Controls.AddRange(New Control() {Label1, TextBox1, Button1})
    End Sub

    ''' <summary>
    ''' The box starts from the name now held in GlobalPort.name.
    ''' </summary>
    Private Sub mc_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        TextBox1.Text = GlobalPort.name
    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        ' The trimmed text goes to memory and to every row of xtsz, because the update has no
        ' where clause; a blank box saves an empty name.
        GlobalPort.name = TextBox1.Text.Trim
        xt_sql("update xtsz set name=@p0", GlobalPort.name)
        ' Form1 here is the default instance, so the main window's title changes at once instead
        ' of only after a restart.
        Form1.Text = "BackupAlbum -  " & GlobalPort.name
        Me.Close()
    End Sub
End Class
