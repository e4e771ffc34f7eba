Imports System.Reflection

''' <summary>
''' Answers the message boxes that the code under test shows on this thread and keeps their texts; any other
''' window that stays open is handed to OnForm. Mono's message box keeps its text in the field msgbox_text.
''' </summary>
Public Class MessageBoxes
    Implements IDisposable
    Public ReadOnly Texts As New List(Of String)
    Public Answer As DialogResult = DialogResult.OK
    Public OnForm As Action(Of Form)
    Private WithEvents timer As New Timer With {.Interval = 200}

    Public Sub New()
        timer.Start()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        timer.Dispose()
    End Sub

    Private Sub timer_Tick(sender As Object, e As EventArgs) Handles timer.Tick
        Dim answered As Boolean = False
        For Each f As Form In Application.OpenForms.Cast(Of Form).ToList
            Dim text As FieldInfo = f.GetType.GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
            If text IsNot Nothing Then
                Texts.Add(CStr(text.GetValue(f)))
                f.DialogResult = Answer
                answered = True
            End If
        Next
        If answered OrElse OnForm Is Nothing Then Return
        For Each f As Form In Application.OpenForms.Cast(Of Form).Where(Function(w) w.Visible).ToList
            OnForm(f)
        Next
    End Sub
End Class
