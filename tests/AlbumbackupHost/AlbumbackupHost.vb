Imports System.Reflection

''' <summary>
''' Starts Albumbackup through its own Main. Once Form1 has loaded it prints what the window, its lists and the
''' tray icon show, closes the window as a user does, double-clicks the tray icon, opens the backup folder and
''' prints the window again; when a file named "exit" appears in the current folder it presses the toolbar's
''' Exit. The texts of the message boxes shown (answered OK) are printed as the process ends, however it ends.
''' </summary>
Module AlbumbackupHost
    Private ReadOnly boxes As New MessageBoxes
    Private WithEvents timer As New Timer With {.Interval = 500}
    Private reported As Boolean = False

    Sub Main(ByVal args() As String)
        AddHandler AppDomain.CurrentDomain.ProcessExit, Sub() boxes.Texts.ForEach(Sub(t) Console.WriteLine("MESSAGE " & t))
        timer.Start()
        Albumbackup.My.MyApplication.Main(args)
    End Sub

    Private Function Rows(ByVal list As ListView) As String
        Return String.Join(";", list.Items.Cast(Of ListViewItem).Select(Function(i) String.Join(",", i.SubItems.Cast(Of ListViewItem.ListViewSubItem).Select(Function(s) s.Text))))
    End Function

    Private Sub timer_Tick(sender As Object, e As EventArgs) Handles timer.Tick
        Dim window As Albumbackup.Form1 = Albumbackup.My.MyProject.Forms.Form1
        If Not reported Then
            reported = True
            Console.WriteLine("TITLE " & window.Text)
            Console.WriteLine("TRAY " & window.NotifyIcon1.Text & " " & window.NotifyIcon1.Visible & " " & (window.NotifyIcon1.Icon IsNot Nothing))
            Console.WriteLine("FOLDER " & window.Label1.Text)
            Console.WriteLine("DEVICES " & Rows(window.ListView1))
            Console.WriteLine("HISTORY " & Rows(window.lvwTx))
            window.Close()
            Console.WriteLine("CLOSED " & window.Visible & " " & window.IsDisposed)
            GetType(NotifyIcon).GetMethod("OnMouseDoubleClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(window.NotifyIcon1, {New MouseEventArgs(MouseButtons.Left, 2, 0, 0, 0)})
            window.Button2.PerformClick()
            Dim screen As Size = SystemInformation.PrimaryMonitorSize
            Console.WriteLine("SHOWN " & window.Visible & " " & window.WindowState.ToString & " " & (screen.Width - window.Right) & " " & (screen.Height - window.Bottom))
        ElseIf File.Exists("exit") Then
            timer.Stop()
            window.ToolStripButton7.PerformClick()
        End If
    End Sub
End Module
