' Stand-in for ThoughtWorks.QRCode's QRCodeEncoder, which no package registry serves.
' It keeps only the members that rwm.WritePic calls and hands the encoding to the ZXing.Net package.
Imports System.Collections.Generic
Imports System.Drawing
Imports System.Text
Imports ZXing
Imports ZXing.QrCode.Internal

Namespace ThoughtWorks.QRCode.Codec

    Public Class QRCodeEncoder
        Public Enum ENCODE_MODE
            [BYTE]
        End Enum

        Public Enum ERROR_CORRECTION
            M
        End Enum

        Public Property QRCodeEncodeMode As ENCODE_MODE
        Public Property QRCodeErrorCorrect As ERROR_CORRECTION
        ' 0 lets the encoder take the smallest version that holds the data.
        Public Property QRCodeVersion As Integer
        Public Property QRCodeScale As Integer = 4

        ' The text goes in as bytes of the given encoding; each module is QRCodeScale pixels wide,
        ' inside a white border of four modules.
        Public Function Encode(ByVal content As String, ByVal encoding As Encoding) As Bitmap
            Dim hints As New Dictionary(Of EncodeHintType, Object)
            hints(EncodeHintType.CHARACTER_SET) = encoding.WebName
            If QRCodeVersion > 0 Then hints(EncodeHintType.QR_VERSION) = QRCodeVersion
            Dim matrix As ByteMatrix = ZXing.QrCode.Internal.Encoder.encode(content, ErrorCorrectionLevel.M, hints).Matrix
            Dim bmp As New Bitmap((matrix.Width + 8) * QRCodeScale, (matrix.Height + 8) * QRCodeScale)
            Using g As Graphics = Graphics.FromImage(bmp)
                g.Clear(Color.White)
                For y As Integer = 0 To matrix.Height - 1
                    For x As Integer = 0 To matrix.Width - 1
                        If matrix(x, y) = 1 Then g.FillRectangle(Brushes.Black, (x + 4) * QRCodeScale, (y + 4) * QRCodeScale, QRCodeScale, QRCodeScale)
                    Next
                Next
            End Using
            Return bmp
        End Function
    End Class

End Namespace
