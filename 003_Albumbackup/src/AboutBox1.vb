''' <summary>
''' The about window: product, version, copyright and description (AboutBox1_str1 … str6).
''' </summary>
Public Class AboutBox1
    Inherits Form

    Friend WithEvents LabelProductName As New Label
    Friend WithEvents LabelVersion As New Label
    Friend WithEvents LabelCopyright As New Label
    Friend WithEvents TextBoxDescription As New TextBox
    Friend WithEvents OKButton As New Button

    ''' <summary>
    ''' Every text is read from language here in the constructor, so the about box shows the
    ''' language that is current when it is created; the layout uses fixed bounds inside a 400 by
    ''' 220 client area.
    ''' </summary>
    Public Sub New()
        Me.Text = language.GetString("AboutBox1_str1") & " BackupAlbum"
        Me.ClientSize = New Size(400, 220)
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.StartPosition = FormStartPosition.CenterParent
        LabelProductName.Text = language.GetString("AboutBox1_str2") & ": BackupAlbum"
        ' The format "#000" pads the number to at least three digits: myVer 7 shows "1.007", 42
        ' shows "1.042" and 1234 shows "1.1234".
        LabelVersion.Text = language.GetString("AboutBox1_str3") & ": 1." & Format(Form1.myVer, "#000")
        LabelCopyright.Text = language.GetString("AboutBox1_str4")
        TextBoxDescription.Text = language.GetString("AboutBox1_str5")
        TextBoxDescription.Multiline = True
        TextBoxDescription.ReadOnly = True
        OKButton.Text = language.GetString("AboutBox1_str6")
        ' With this DialogResult the button closes the form and returns OK when it is shown with
        ' ShowDialog, with no Click handler; AcceptButton lets Enter do the same.
        OKButton.DialogResult = DialogResult.OK
        Me.AcceptButton = OKButton
        LabelProductName.SetBounds(12, 12, 376, 20)
        LabelVersion.SetBounds(12, 38, 376, 20)
        LabelCopyright.SetBounds(12, 64, 376, 20)
        TextBoxDescription.SetBounds(12, 90, 376, 80)
        OKButton.SetBounds(313, 182, 75, 26)
        Me.Controls.AddRange(New Control() {LabelProductName, LabelVersion, LabelCopyright, TextBoxDescription, OKButton})
    End Sub
End Class
