''' <summary>
''' The help window opened from the toolbar: help_str1 in a read-only text box.
''' </summary>
Public Class help
    Inherits Form

    Friend WithEvents TextBox1 As New TextBox

    Public Sub New()
        Me.ClientSize = New Size(480, 260)
        Me.StartPosition = FormStartPosition.CenterScreen
        TextBox1.Multiline = True
        TextBox1.ReadOnly = True
        TextBox1.ScrollBars = ScrollBars.Vertical
        TextBox1.Dock = DockStyle.Fill
        Me.Controls.Add(TextBox1)
    End Sub

    ' Form1 makes its help window before the language is chosen, so the texts are set when it opens.
    Private Sub help_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Me.Text = language.GetString("form_a25")
        TextBox1.Text = language.GetString("help_str1")
    End Sub
End Class
