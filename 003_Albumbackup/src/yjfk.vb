''' <summary>
''' A feedback form sends the user's text and e-mail address together with a type chosen in
''' ComboBox1, either value 0 or value 1. Choosing 1 starts log capture through log_open and records
''' the start in the shared writelog and writetime, which persist after the form closes. Sending is
''' then locked until more than 10 minutes have passed. The Load event and the timer both recompute
''' the remaining minutes, so reopening the form resumes the countdown.
''' </summary>
Public Class yjfk
    Private Sub yjfk_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        csh()
        ' The item values 0 and 1 are what gets sent as lx and what SelectedIndexChanged tests.
        ComboBox1.Items.Add(New ComboBoxItem(language.GetString("yjfk_a1"), 0))
        ComboBox1.Items.Add(New ComboBoxItem(language.GetString("yjfk_a2"), 1))
        If writelog = 1 Then
            ' This fires SelectedIndexChanged, but because writelog is already 1 the capture is
            ' not restarted and writetime keeps its value.
            ComboBox1.SelectedIndex = 1
            Dim minutes As Integer = DateDiff(DateInterval.Minute, writetime, Now)
            If minutes > 10 Then
                Button1.Enabled = True
                Label1.Visible = False
            Else
                Button1.Enabled = False
                ' Every "10" in the text becomes the remaining minutes; for example, after 3
                ' minutes it shows 7.
                Label1.Text = language.GetString("yjfk_a5").Replace("10", 10 - minutes)
                Label1.Visible = True
            End If
        Else
            Button1.Enabled = True
            ' This fires SelectedIndexChanged's value-0 branch, which calls log_close.
            ComboBox1.SelectedIndex = 0
            writelog = 0
            Label1.Visible = False
        End If
    End Sub
    Private Sub csh()
        Button2.Text = language.GetString("frmmain_str55")
        Button1.Text = language.GetString("AboutBox1_str8")
        Me.Text = language.GetString("AboutBox1_str7")
    End Sub
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        ' Only an empty box is rejected; text made of spaces passes.
        If TextBox1.Text = "" Then
            clsDb.alert(language.GetString("yjfk_a3"))
            Exit Sub
        End If
        If Not hf_class.IsValidEmail(TextBox2.Text) Then
            clsDb.alert(language.GetString("yjfk_a7"))
            Exit Sub
        End If
        Dim reply As String
        ' Used when nothing is selected.
        Dim lx As String = "0"
        Dim selectedItem As ComboBoxItem = CType(ComboBox1.SelectedItem, ComboBoxItem)
        If selectedItem IsNot Nothing Then
            lx = selectedItem.Value.ToString()
        End If
        ' Cleared before uploading, so the timer stops updating the label whether or not the
        ' upload succeeds.
        writelog = 0
        reply = clsDb.UpLoad_Yjfk(TextBox1.Text & " EMAIL:" & TextBox2.Text, lx)
        ' The form closes only when the server returns a message; an empty reply leaves it open.
        If Not reply = "" Then
            clsDb.alert(reply)
            Me.Close()
        End If
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Me.Close()
    End Sub


    Private Sub ComboBox1_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles ComboBox1.SelectedIndexChanged
        Dim selectedItem As ComboBoxItem = CType(ComboBox1.SelectedItem, ComboBoxItem)

        If selectedItem IsNot Nothing Then
            If selectedItem.Value.ToString() = "1" Then
                ' Re-selecting 1 while capture is running neither resets writetime nor opens the
                ' log again.
                If writelog = 0 Then
                    writelog = 1
                    writetime = Now()
                    Button1.Enabled = False
                    Label1.Text = language.GetString("yjfk_a5")
                    clsDb.alert(language.GetString("yjfk_a6"))
                    Label1.Visible = True
                    log_open()
                End If
            Else
                writelog = 0
                Button1.Enabled = True
                Label1.Visible = False
                log_close()
            End If
        End If
    End Sub

    Private Sub Timer1_Tick(sender As System.Object, e As System.EventArgs) Handles Timer1.Tick
        If writelog = 1 Then
            Dim minutes As Integer = DateDiff(DateInterval.Minute, writetime, Now)
            ' Once more than 10 minutes have passed, sending is allowed again, but writelog stays
            ' 1 until the user submits or switches to 0.
            If minutes > 10 Then
                Button1.Enabled = True
                Label1.Visible = False
            Else
                Button1.Enabled = False
                Label1.Text = language.GetString("yjfk_a5").Replace("10", 10 - minutes)
                Label1.Visible = True
            End If
        End If
    End Sub

End Class
