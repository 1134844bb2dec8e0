Imports IntraSell_DLL
Imports IntraSell_MQTT

Public Class SumupSDKIntegration
    Implements InterfacePaymentProvider
    Dim settings As New ClassSettings
    Dim CALLBACK_URL_LIVE As String = "http://www.shop.example/sumup"
    Dim CALLBACK_URL_TEST As String = "http://localhost:62128/callback.aspx"
    Dim TEST_MODE As Boolean

    Dim CALLBACK_URL As String
    Private current_amount As Decimal
    Private current_currency As String
    Private btnPayment As Button
    Private timer As New Timer
    Public Event PurchaseFailed(reason As String) Implements InterfacePaymentProvider.PurchaseFailed
    Public Event PurchaseOK(amount As Decimal) Implements InterfacePaymentProvider.PurchaseOK
    Public Event PurchaseTimeout() Implements InterfacePaymentProvider.PurchaseTimeout
    Public UcMqttSubscriber1 As ucMqttSubscriber

    Sub New(_UcMqttSubscriber1 As ucMqttSubscriber)
        UcMqttSubscriber1 = _UcMqttSubscriber1
        InitProvider()
    End Sub

    Public Sub Balance() Implements InterfacePaymentProvider.Balance
        ModuleLog.WriteLog("Sumup:Balance")
    End Sub

    Private LastCommandReceived As String = Nothing

    Public Event BalanceFailed(reason As String) Implements InterfacePaymentProvider.BalanceFailed
    Public Event BalanceOK(amount As Decimal) Implements InterfacePaymentProvider.BalanceOK

    Public Sub Cancel(amount As Decimal) Implements InterfacePaymentProvider.Cancel
        ModuleLog.WriteLog("Sumup:Cancel")
    End Sub

    Public Sub DisposeProvider() Implements InterfacePaymentProvider.DisposeProvider
        ModuleLog.WriteLog("Sumup:DisposeProvider")
    End Sub

    Public Function GetBalanceButton() As Button Implements InterfacePaymentProvider.GetBalanceButton
        Return Nothing
    End Function

    Public Function GetPaymentButton() As Button Implements InterfacePaymentProvider.GetPaymentButton
        ModuleLog.WriteLog("Sumup:btnPayment_Click")
        If btnPayment Is Nothing Then
            btnPayment = New Button With {
                .BackgroundImage = My.Resources.sumup,
                .BackgroundImageLayout = ImageLayout.Zoom,
                .Width = 85,
                .Height = 130,
                .TextAlign = ContentAlignment.BottomRight,
                .Text = "via SDK"
                }
            AddHandler btnPayment.Click, AddressOf btnPayment_Click
        End If

        Return btnPayment
    End Function

    Private Sub btnPayment_Click(sender As Object, e As EventArgs)
        Try

            ModuleLog.WriteLog("Sumup:btnPayment_Click")
            Purchase(current_amount, current_currency)

        Catch ex As Exception
            ModuleMessages.HandleAppError(ex)
        End Try
    End Sub

    Public Sub InitProvider() Implements InterfacePaymentProvider.InitProvider
        ModuleLog.WriteLog("Sumup:InitProvider")

        Dim mandant As String = settings.Read("SUMUP.MANDANT")

        UcMqttSubscriber1.Konfiguriere("Sumup_Plugin_Client", mandant, mandant & "/sumup/response_payment")
        AddHandler UcMqttSubscriber1.NewCommandDetected, AddressOf NewCommandDetected

    End Sub


    Private Sub NewCommandDetected(command As String)
        ModuleLog.WriteLog($"NewCommandDetected {command}")

        If LastCommandReceived = command Then
            ModuleLog.WriteLog($"Ignore NewCommandDetected {command}")
            Exit Sub
        End If
        LastCommandReceived = command


        If command.ToLower.Contains("success") Then
            If command.Contains(current_amount.ToString.Replace(",", ".")) Then
                RaiseEvent PurchaseOK(current_amount)
            Else
                ModuleLog.WriteLog($"IGNORE {command}")
            End If
        ElseIf command.ToLower.Contains("failed") Then
            RaiseEvent PurchaseFailed(command.ToLower)
        ElseIf command.ToLower.Contains("timeout") Then
            RaiseEvent PurchaseTimeout()
        Else
            ModuleLog.WriteLog($"Error: NOT handleded command {command}")
        End If

    End Sub


    Public Function BuildIntraSellPaymentLink(amount As Decimal)
        Dim mandant As String = settings.Read("SUMUP.MANDANT")
        Dim affiliate_key As String = settings.Read("SUMUP.AFFILIATE_KEY")
        Dim app_id As String = "YOUR_APP_ID"
        Dim amount_string As String = amount.ToString.Replace(",", ".")
        Dim title As String = $"IntraSell Kassa"
        Dim receipt_mobilephone As String = "+430000000000"
        Dim receipt_email As String = "payment@shop.example"

        Dim PARAMETERS As String = $"mandant={mandant}&affiliate-key={affiliate_key}&app-id={app_id}&amount={amount_string}&total={amount_string}&title={title}&receipt-mobilephone={receipt_mobilephone}&receipt-email={receipt_email}"
        Dim URL As String = $"https://shop.example/sumup/StartPayment.aspx?{PARAMETERS}"
        Return URL
    End Function

    Function BuildPaymentLink(amount As Decimal)
        Dim mandant As String = settings.Read("SUMUP.MANDANT")
        Dim affiliate_key As String = settings.Read("SUMUP.AFFILIATE_KEY")
        Dim app_id As String = "YOUR_APP_ID"
        Dim amount_string As String = amount.ToString.Replace(",", ".")
        Dim title As String = $"IntraSell Kassa"
        Dim receipt_mobilephone As String = "+430000000000"
        Dim receipt_email As String = "payment@shop.example"

        Dim paymentID As String = Format(Now, "yyyyMMdd_HHmmss")
        Dim foreign_tx_id As String = $"{mandant}_{amount_string}_{paymentID}" 'einmalige ID

        Dim URL As String = $"sumupmerchant://pay/1.0?foreign-tx-id={foreign_tx_id}&affiliate-key={affiliate_key}&app-id={app_id}&amount={amount_string}&total={amount_string}&currency=EUR&title={title}&receipt-mobilephone={receipt_mobilephone}&receipt-email={receipt_email}&callback=https://shop.example/sumup/ConfirmPayment.aspx&callbacksuccess=https://shop.example/sumup/ConfirmPayment.aspx&callbackfail=https://shop.example/sumup/ConfirmPayment.aspx"

        Return URL
    End Function

    Public Sub Purchase(amount As Decimal, currency As String) Implements InterfacePaymentProvider.Purchase
        ModuleLog.WriteLog("Purchase Amount=" & amount & ", currency=" & currency)
        current_amount = amount
        current_currency = currency

        Dim mandant As String = settings.Read("SUMUP.MANDANT")
        Dim affiliate_key As String = settings.Read("SUMUP.AFFILIATE_KEY")
        Dim app_id As String = "YOUR_APP_ID"
        Dim amount_string As String = amount.ToString.Replace(",", ".")


        Dim SumupPaymentLink = BuildPaymentLink(amount)
        Dim message = "{""sumupPaymentLink"":""" & SumupPaymentLink & """, ""amount"":" & amount_string & ", ""affiliate_key"": """ & affiliate_key & """, ""app_id"": """ & app_id & """, ""title"": ""IntraSell Kassa"", ""receiptEmail"": ""payment@shop.example"", ""receiptSMS"": ""+430000000000""}"

        ModuleLog.WriteLog("Send message=" & message)

        UcMqttSubscriber1.SendMessage($"{mandant}/sumup/request_payment", message)

        timer.Interval = 5000
        timer.Enabled = True
    End Sub

    Public Sub OpenPaymentLink(amount As Decimal, currency As String)
        Dim SumupPaymentLink = BuildIntraSellPaymentLink(amount)
        Process.Start(SumupPaymentLink)
    End Sub


    Public Sub SetAmount(amount As Decimal, currency As String) Implements InterfacePaymentProvider.SetAmount
        current_amount = amount
        current_currency = currency

        BuildQRCode()

    End Sub
    Private Sub BuildQRCode()
        Try

            Dim mandant As String = settings.Read("SUMUP.MANDANT")

            Dim qrCodeUtil As New QRCoder.QRCodeUtil
            Dim bmp As Bitmap = qrCodeUtil.RenderQrCode("https://shop.example/sumup/WaitPayment.aspx?mandant=" & mandant)
            Dim PictureBox As New PictureBox With {
                .Top = 0,
                .Left = 0,
                .Width = 132,
                .Height = 132,
                .Image = bmp
                }

            Dim ucSumupHilfe As New ucSumupHilfe

            Dim Achtung = New Achtung()
            Achtung.ShowMessage("QR Code", "QR Code am Handy Scannen!", Nothing)
            Achtung.Controls.Clear()
            Achtung.Controls.Add(ucSumupHilfe)
            Achtung.Show()

            Dim timer As New Timer
            timer.Enabled = True
            timer.Interval = 20000
            AddHandler timer.Tick, Sub(sender, args)
                                       Achtung.Close()
                                       timer.Dispose()
                                   End Sub
        Catch ex As Exception
            ModuleMessages.HandleAppError(ex)
        End Try
    End Sub

End Class
