''' <summary>
''' Asks a version-check web service for the newest version number and compares it with myVer. If
''' the service reports a higher number and the user agrees, it starts Albumbackup_NOTESUPDATE.exe
''' from the current directory with myVer as its argument and ends the application. isTest = "1"
''' selects a fixed test endpoint; otherwise the address is built from GlobalVariables.http and the
''' host passed to GlobalHy.setwz. isSdsj = "1" makes an up-to-date result visible to the user.
''' </summary>
Public Class TasksClass_up
    Friend isTest As String
    Friend myVer As String
    Public Sub CheckAndUpdate(Optional ByVal isSdsj As String = "")
        Dim Svc As New CheckVer.albumbackup_CheckVer
        Dim strReturn As String
        Dim NewVer As Integer

        Dim pasw As String = clsDb.GETMD5("YOUR_CHECKVER_PASSWORD")
        Try

            If isTest = "1" Then
                Svc.Url = "http://192.168.1.200:2888/F12300_JZ/albumbackup_CheckVer.asmx?wsdl"
                GlobalHy.setwz("192.168.1.200:2888")
                GlobalVariables.http = "http://"
            Else
                GlobalHy.setwz(GlobalVariables.gjym)
                Svc.Url = GlobalVariables.http + GlobalHy.hy.wz + "/F12300_JZ/albumbackup_CheckVer.asmx?wsdl"
            End If
            strReturn = Svc.Check_Ver(pasw)
            ' Only a non-empty numeric reply is used. Any other reply, or any exception in the
            ' Try, ends the check silently.
            If Not strReturn Is Nothing AndAlso Not strReturn = "" AndAlso IsNumeric(strReturn.Trim) Then
                NewVer = strReturn.Trim

                ' myVer is a String compared with an Integer, so VB compares the two as numbers.
                ' For example, "12" < 13 is True.
                If myVer < NewVer Then
                    If MessageBox.Show(GlobalVariables.jsbmc + "有新的版本是否现在就升级？", "升级提示", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                        Try
                            Process.Start(IO.Path.Combine(IO.Directory.GetCurrentDirectory(), "Albumbackup_NOTESUPDATE.exe"), myVer)
                            Application.Exit()
                            End


                        Catch ex As Exception
                            clsDb.alert("找不到升级向导程序，无法升级.")
                        End Try
                    End If
                Else
                    If isSdsj = "1" Then
                        clsDb.alert("已经是最新版本，无需升级.")

                    End If
                End If
            End If
        Catch ex As Exception

        Finally
            ' The Finally disposes the proxy on every path, including after a swallowed exception.
            Svc.Dispose()
        End Try


    End Sub
End Class
