''' <summary>
''' When the control loads, it builds a payment-page URL from the SUMUP.MANDANT setting, renders it
''' as a QR code bitmap with QRCoder and shows it as the picture box background. Any error is sent
''' to the shared application error handler.
''' </summary>
Public Class ucSumupHilfe
    Private Sub ucSumupHilfe_Load(sender As Object, e As EventArgs) Handles Me.Load
        BuildQRCode()
    End Sub

    Private Sub BuildQRCode()
        Try
            Dim settings As New IntraSell_DLL.ClassSettings
            Dim cu As New QRCoder.QRCodeUtil
            Dim sMandant As String = settings.Read("SUMUP.MANDANT")
            Dim myBitMap As Bitmap = cu.RenderQrCode("https://paybridge.example/sumup/WaitPayment.aspx?mandant=" & sMandant)
            PictureBoxQRCode1.BackgroundImage = myBitMap
        Catch ex As Exception
            HandleAppError(ex)
        End Try
    End Sub

    Private Sub HandleAppError(ex As Exception)
        IntraSell_DLL.ModuleMessages.HandleAppError(ex, Nothing, False)
    End Sub

End Class
