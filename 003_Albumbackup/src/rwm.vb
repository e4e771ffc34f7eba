' On form load, gathers this machine's IPv4 addresses and turns them, with values from GlobalPort
' and a password flag, into one comma-separated string rendered as a QR code in PictureBox1. The
' window caption is set first, and WritePic sets the label text after the image.
Imports ThoughtWorks.QRCode.Codec 

Public Class rwm

    Private Sub rwm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim hostName As String = System.Net.Dns.GetHostName()
        Dim ipList As Net.IPAddress() = Net.Dns.GetHostAddresses(hostName)
        csh()

        Dim ipv4 As String = ""

        Console.WriteLine(ipList.Count)


        ' IPv6 addresses are skipped, and multiple IPv4 addresses are joined with ";" so they stay
        ' a single comma-separated field, e.g. two addresses give "a;b".
        For Each IpAdr As Net.IPAddress In ipList
            If IpAdr.AddressFamily = Net.Sockets.AddressFamily.InterNetwork Then
                If (ipv4 = "") Then
                    ipv4 = IpAdr.ToString()
                Else
                    ipv4 = ipv4 + ";" + IpAdr.ToString()
                End If

            End If

        Next


        ' Only a flag is sent: "1" when GlobalPort.pass is non-empty, otherwise "0".
        Dim flagstr As String = "0"
        If Not String.IsNullOrEmpty(GlobalPort.pass) Then
            flagstr = "1"
        End If

      
        ' Field order is sbwym, name, port, address list, flag.
        Dim payload As String = GlobalPort.sbwym + "," + GlobalPort.name + "," + CStr(GlobalPort.Port) + "," + ipv4 + "," + flagstr
        Console.WriteLine(payload)
        WritePic(payload)

    End Sub


    Public Sub WritePic(ByVal strData As String)

        Dim qrCodeEncoder As QRCodeEncoder = New QRCodeEncoder

        qrCodeEncoder.QRCodeEncodeMode = QRCodeEncoder.ENCODE_MODE.BYTE

        qrCodeEncoder.QRCodeErrorCorrect = QRCodeEncoder.ERROR_CORRECTION.M

        qrCodeEncoder.QRCodeVersion = 0
        '如果设置值则固定了生产的码的大小，生成的码比较小
        '版本号越大，则可储存的信息越大，点越密

        qrCodeEncoder.QRCodeScale = 10
        '每个点的像素宽度， 默认为4，也即点的大小，越大码越大
        '否则会出现条码显示不全
        Dim bmp As System.Drawing.Bitmap = qrCodeEncoder.Encode(strData, System.Text.Encoding.Default)
        Me.PictureBox1.Image = bmp
        Label1.Text = language.GetString("rwm_a2")
    End Sub

    Private Sub csh()
        Me.Text = language.GetString("rwm_a1")
    End Sub
End Class
