Option Explicit On 

Imports Microsoft.VisualBasic
Imports System.Net
Imports System.IO

''' <summary>
''' Downloads a URL over HTTP into a local file while advancing a WinForms progress bar, returning
''' "1" on success or the exception text on failure; the response is copied to the file in chunks,
''' and a beep sounds on every path.
''' </summary>
Public Class update

    Public Shared Function DownFile(ByVal URL As String, ByVal Filename As String, ByVal Prog As System.Windows.Forms.ProgressBar) As String

        Dim buffer As Byte()
        Dim tmp_hr As HttpWebRequest
        Dim tmp_rp As HttpWebResponse = Nothing
        Dim DataStream As Stream = Nothing
        Dim FileStream As Stream = Nothing

        Try

            tmp_hr = CType(WebRequest.Create(URL), System.Net.HttpWebRequest)

            tmp_rp = CType(tmp_hr.GetResponse(), System.Net.HttpWebResponse)

            Dim fileSize As Long = tmp_rp.ContentLength

            'the length of the requested file
            If fileSize > 0 Then
                ' ContentLength is -1 when the server sends no length, so Maximum then keeps its
                ' earlier value.
                Prog.Maximum = CInt(fileSize)
            End If

            DataStream = tmp_rp.GetResponseStream()
            FileStream = New FileStream(Filename, FileMode.Create)
            Dim lFilebyWrite As Long = 0
            ' The VB bound is the upper index, so this buffer holds 1025 bytes.
            buffer = New Byte(1024) {}
            Dim lReadbyte As Integer = DataStream.Read(buffer, 0, buffer.Length)

            'loop while Reading file
            While (lReadbyte > 0)
                ' Lets the UI repaint between chunks, since the read blocks the UI thread.
                Application.DoEvents()
                lFilebyWrite += lReadbyte
                FileStream.Write(buffer, 0, lReadbyte)
                ' Clamped because Value may not exceed Maximum; with Maximum 100 and 5000 bytes
                ' written, Value stays at 100.
                Prog.Value = CInt(Math.Min(lFilebyWrite, CLng(Prog.Maximum)))
                lReadbyte = DataStream.Read(buffer, 0, buffer.Length)
            End While

            FileStream.Close()
            DataStream.Close()

            Return "1"

        Catch ex As Exception
            If FileStream IsNot Nothing Then FileStream.Close()
            If DataStream IsNot Nothing Then DataStream.Close()
            If tmp_rp IsNot Nothing Then tmp_rp.Close()
            ' Failure is reported as text, which callers tell apart from the "1" returned on
            ' success.
            Return ex.ToString()
        Finally
            Beep()
        End Try
    End Function

End Class
