' Stand-in for the one class of the real iTextSharp that iTextSharp.LGPLv2.Core lacks:
' only what Main.39 calls. The QR code itself is made by QRCoder.
Namespace Global.iTextSharp.text.pdf
    Public Class BarcodeQRCode
        Private Dati As QRCoder.QRCodeData

        Public Sub New(ByVal content As String, ByVal width As Integer, ByVal height As Integer, ByVal hints As Object)
            Dati = New QRCoder.QRCodeGenerator().CreateQrCode(content, QRCoder.QRCodeGenerator.ECCLevel.L)
        End Sub

        Public Function GetImage() As Global.iTextSharp.text.Image
            Return Global.iTextSharp.text.Image.GetInstance(New QRCoder.PngByteQRCode(Dati).GetGraphic(1))
        End Function
    End Class
End Namespace
