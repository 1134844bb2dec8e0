' Stand-in for the host's QRCoder.QRCodeUtil: hands on to the QRCoder package.
Imports QRCoder

Namespace Global.QRCoder
    Public Class QRCodeUtil
        Public Function RenderQrCode(text As String) As Bitmap
            Return New QRCode(New QRCodeGenerator().CreateQrCode(text, QRCodeGenerator.ECCLevel.Q)).GetGraphic(3)
        End Function
    End Class
End Namespace
