''' <summary>
''' Starts the updater's Form1 as Albumbackup does, with the current version as its argument, prints the texts
''' of the message boxes it shows, and prints the title of a window that waits ("upgrade" as a second argument
''' presses its Upgrade button first). With no argument it stands for the new Albumbackup.exe and ends at once.
''' </summary>
Module UpdaterHost
    Sub Main(ByVal args() As String)
        If args.Length > 0 Then Run(args)
    End Sub

    Sub Run(ByVal args() As String)
        Dim pressed As Boolean = False
        Dim boxes As New MessageBoxes
        boxes.OnForm = Sub(f)
                           If args.Length > 1 AndAlso Not pressed Then
                               pressed = True
                               ' Posted, so that the timer is free again for the message boxes of the upgrade.
                               f.BeginInvoke(New Action(AddressOf CType(f.Controls.Find("Button1", True)(0), Button).PerformClick))
                           Else
                               Console.WriteLine("WINDOW " & f.Text)
                               f.Close()
                           End If
                       End Sub
        OA_PRINTUPDATE.Form1.Main()
        For Each text As String In boxes.Texts
            Console.WriteLine("MESSAGE " & text)
        Next
    End Sub
End Module
