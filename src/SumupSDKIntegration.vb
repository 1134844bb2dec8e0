Imports System.Drawing
Imports IntraSell_DLL
Imports IntraSell_MQTT
Imports QRCoder
Imports System.Text.RegularExpressions

''' <summary>
''' Implements the payment provider interface over MQTT. The constructor stores the subscriber and
''' InitProvider subscribes to the response topic. Purchase records the amount and publishes a JSON
''' request. NewCommandDetected then turns the reply text into PurchaseOK, PurchaseFailed or
''' PurchaseTimeout.
''' </summary>
Public Class SumupSDKIntegration
Implements InterfacePaymentProvider

    ''' <summary>
    ''' Supplies SUMUP.MANDANT, which becomes the MQTT topic prefix, and SUMUP.AFFILIATE_KEY, which
    ''' goes into links and requests.
    ''' </summary>
    Dim settings As New ClassSettings
    Dim CALLBACK_URL_LIVE As String = "http://www.paydesk.example/sumup"
    Dim CALLBACK_URL_TEST As String = "http://localhost:62128/callback.aspx"
    Dim TEST_MODE As Boolean


    Dim CALLBACK_URL As String
    ''' <summary>
    ''' Set by SetAmount and Purchase. The button click pays this amount, and NewCommandDetected
    ''' only accepts a success reply that contains it.
    ''' </summary>
    Dim current_amount As Decimal
    Dim current_currency As String
    Dim btnPayment As Button
    Dim timer As New Timer()


    Public Event PurchaseFailed(message As String) Implements InterfacePaymentProvider.PurchaseFailed

    Public Event PurchaseOK(amount As Decimal) Implements InterfacePaymentProvider.PurchaseOK

    Public Event PurchaseTimeout() Implements InterfacePaymentProvider.PurchaseTimeout

    Public Event BalanceFailed(message As String) Implements InterfacePaymentProvider.BalanceFailed

    Public Event BalanceOK(amount As Decimal) Implements InterfacePaymentProvider.BalanceOK

    ''' <summary>
    ''' The subscriber must be assigned before InitProvider runs, because InitProvider configures it
    ''' and attaches a handler to it.
    ''' </summary>
    Public Sub New(_UcMqttSubscriber1 As ucMqttSubscriber)
        UcMqttSubscriber1 = _UcMqttSubscriber1

        InitProvider()
    End Sub


    ''' <summary>
    ''' Only writes a log entry; no balance event is raised.
    ''' </summary>
    Public Sub Balance() Implements InterfacePaymentProvider.Balance
        ModuleLog.WriteLog("Sumup:Balance")

    End Sub

    ''' <summary>
    ''' Only writes a log entry; no cancellation is sent over MQTT.
    ''' </summary>
    Public Sub Cancel(amount As Decimal) Implements InterfacePaymentProvider.Cancel
        ModuleLog.WriteLog("Sumup:Cancel")

    End Sub

    Public Sub DisposeProvider() Implements InterfacePaymentProvider.DisposeProvider
        ModuleLog.WriteLog("Sumup:DisposeProvider")

    End Sub

    ''' <summary>
    ''' Callers must expect Nothing here, since this provider creates no balance button.
    ''' </summary>
    Public Function GetBalanceButton() As Button Implements InterfacePaymentProvider.GetBalanceButton
        Return Nothing
    End Function

    ''' <summary>
    ''' Built once and then reused, so the Click handler is attached a single time however often
    ''' this is called.
    ''' </summary>
    Public Function GetPaymentButton() As Button Implements InterfacePaymentProvider.GetPaymentButton
        ModuleLog.WriteDebug("Sumup:GetPaymentButton")
        If btnPayment Is Nothing Then
            btnPayment = New Button
            btnPayment.BackgroundImage = My.Resources.sumup
            btnPayment.BackgroundImageLayout = ImageLayout.Zoom

            btnPayment.Width = 85
            btnPayment.Height = 130

            btnPayment.TextAlign = ContentAlignment.BottomRight
            btnPayment.Text = "via SDK"

            AddHandler btnPayment.Click, AddressOf btnPayment_Click
        End If
        Return btnPayment
    End Function

    ''' <summary>
    ''' Pays with whatever amount and currency were last stored. Any exception goes to
    ''' HandleAppError instead of escaping the UI event.
    ''' </summary>
    Private Sub btnPayment_Click(sender As Object, e As EventArgs)
        Try
            ModuleLog.WriteDebug("Sumup:btnPayment_Click")
            Purchase(current_amount, current_currency)
        Catch ex As Exception
            ModuleMessages.HandleAppError(ex)
        End Try
    End Sub

    Public Sub InitProvider() Implements InterfacePaymentProvider.InitProvider
        ModuleLog.WriteLog("Sumup:InitProvider")


        Dim mandant = settings.Read("SUMUP.MANDANT")
        ' Replies arrive on "{mandant}/sumup/response_payment", which matches the
        ' "{mandant}/sumup/request_payment" topic that Purchase publishes to.
        UcMqttSubscriber1.Konfiguriere("Sumup_Plugin_Client", mandant, $"{mandant}/sumup/response_payment")

        AddHandler UcMqttSubscriber1.NewCommandDetected, AddressOf NewCommandDetected

    End Sub

    ''' <summary>
    ''' Holds the previous message text. An identical consecutive delivery is logged and dropped, so
    ''' a repeated success cannot raise PurchaseOK twice.
    ''' </summary>
    Dim LastCommandReceived As String = Nothing
    Private Sub NewCommandDetected(topic As String, command As String)
        ModuleLog.WriteLog($"NewCommandDetected {command}")

        If LastCommandReceived = command Then
            ModuleLog.WriteLog($"Ignore NewCommandDetected {command}")
            Return
        Else
            LastCommandReceived = command

        End If

        ' Keywords are tested case-insensitively and in this order, so a text containing both
        ' "success" and "failed" counts as a success.
        If command.ToLower.Contains("success") Then

            ' The lookarounds stop the amount from matching inside a longer number. For 12.50 the
            ' pattern is "12\.50": "success 12.50" matches, but "112.50" and "12.505" do not.
            ' Decimal keeps its scale, so the reply must show the same digits. A success for
            ' another amount is only logged.
            If Regex.IsMatch(command, "(?<![\d.])" & Regex.Escape(current_amount.ToString.Replace(",", ".")) & "(?!\.?\d)") Then

                RaiseEvent PurchaseOK(current_amount)
            Else
                ModuleLog.WriteLog($"IGNORE {command}")
            End If
        ElseIf command.ToLower.Contains("failed") Then
            ' The lowercased reply text becomes the failure message.
            RaiseEvent PurchaseFailed(command.ToLower)
        ElseIf command.ToLower.Contains("timeout") Then
            RaiseEvent PurchaseTimeout()
        Else
            ModuleLog.WriteLog($"Error: NOT handleded command {command}")
        End If

    End Sub


    Public UcMqttSubscriber1 As ucMqttSubscriber

    Public Function BuildIntraSellPaymentLink(amount As Decimal) As String
        Dim mandant = settings.Read("SUMUP.MANDANT")
        Dim affiliate_key = settings.Read("SUMUP.AFFILIATE_KEY")

        Dim app_id As String = "YOUR_SUMUP_APP_ID"
        ' Culture-formatted amount with a comma separator turned into a dot, so "12,50" becomes
        ' "12.50".
        Dim payAmount As String = amount.ToString.Replace(",", ".")
        Dim title As String = "IntraSell Kassa"

        Dim payParam = $"mandant={mandant}&affiliate-key={affiliate_key}&app-id={app_id}&amount={payAmount}&total={payAmount}&title={title}"


        Dim link As String

        link = $"https://paydesk.example/sumup/StartPayment.aspx?{payParam}"

        Return link
    End Function

    Public Function BuildPaymentLink(amount As Decimal) As String
        Dim mandant = settings.Read("SUMUP.MANDANT")
        Dim affiliate_key = settings.Read("SUMUP.AFFILIATE_KEY")

        Dim app_id As String = "YOUR_SUMUP_APP_ID"
        Dim payAmount As String = amount.ToString.Replace(",", ".")
        Dim title As String = "IntraSell Kassa"

        Dim ts = Format(Now, "yyyyMMdd_HHmmss")
        ' The id joins mandant, amount and a timestamp to the second, so two links for the same
        ' mandant and amount in the same second share an id.
        Dim foreign_tx_id = $"{mandant}_{payAmount}_{ts}"

        Dim payParam = $"foreign-tx-id={foreign_tx_id}&affiliate-key={affiliate_key}&app-id={app_id}&amount={payAmount}&total={payAmount}&currency=EUR&title={title}"


        Dim link As String


        ' Uses the sumupmerchant app URI scheme. The generic, success and fail callbacks below all
        ' name the same confirmation page.
        link = $"sumupmerchant://pay/1.0?{payParam}"

        link &= $"&callback=https://paydesk.example/sumup/ConfirmPayment.aspx&callbacksuccess=https://paydesk.example/sumup/ConfirmPayment.aspx&callbackfail=https://paydesk.example/sumup/ConfirmPayment.aspx"

        Return link
    End Function

    Public Sub Purchase(amount As Decimal, currency As String) Implements InterfacePaymentProvider.Purchase
        ModuleLog.WriteLog($"Purchase Amount={amount}, currency={currency}")
        ' Stored before publishing so that NewCommandDetected can compare the reply against this
        ' amount.
        current_amount = amount
        current_currency = currency


        Dim mandant = settings.Read("SUMUP.MANDANT")
        Dim affiliate_key = settings.Read("SUMUP.AFFILIATE_KEY")

        Dim app_id As String = "YOUR_SUMUP_APP_ID"
        Dim payAmount As String = amount.ToString.Replace(",", ".")

        Dim link As String

        Dim title As String = "IntraSell Kassa"

        link = BuildPaymentLink(amount)

        ' The amount is left unquoted, so it is a JSON number. The link and amount use the same
        ' dot formatting as BuildPaymentLink.
        Dim message = "{""sumupPaymentLink"":""" & link & """, " &
            """amount"":" & payAmount & ", " &
            """affiliate_key"": """ & affiliate_key &
            """, ""app_id"": """ & app_id &
            """, ""title"": """ & title &
            """, ""receiptEmail"": ""payment@paydesk.example""" &
            ", ""receiptSMS"": ""+15550100000""}"

        ModuleLog.WriteLog("Send message=" & message)
        UcMqttSubscriber1.SendMessage($"{mandant}/sumup/request_payment", message)

        ' Protect timeout
        timer.Interval = 5000
        timer.Enabled = True

    End Sub

    Public Sub OpenPaymentLink(amount As Decimal, currency As String)
        Dim link As String
        link = BuildIntraSellPaymentLink(amount)
        ' The https link is handed to Process.Start, which opens it with the system's default
        ' handler.
        Process.Start(link)
    End Sub

    Public Sub SetAmount(amount As Decimal, currency As String) Implements InterfacePaymentProvider.SetAmount
        current_amount = amount
        current_currency = currency
        ' Each amount change also opens the QR help window.
        BuildQRCode()
    End Sub

    Private Sub BuildQRCode()
        Try
            Dim mandant = settings.Read("SUMUP.MANDANT")

            Dim qrCodeUtil1 As New QRCodeUtil
            ' The QR target carries only the mandant, not the amount.
            Dim myPic = qrCodeUtil1.RenderQrCode($"https://paydesk.example/sumup/WaitPayment.aspx?mandant={mandant}")

            Dim pb As New PictureBox
            pb.Top = 0
            pb.Left = 0
            pb.Width = 132
            pb.Height = 132

            pb.Image = myPic

            Dim hilfe As New ucSumupHilfe

            Dim frm As New Achtung
            frm.ShowMessage("QR Code", "QR Code am Handy Scannen!", Nothing)
            ' Removes the controls ShowMessage put on the form, so that only the help control is
            ' shown.
            frm.Controls.Clear()


            frm.Controls.Add(hilfe)
            frm.Show()

            ' This local timer shadows the class field. Its handler closes the form after 20
            ' seconds and disposes itself, so it fires only once.
            Dim timer As New Timer
            timer.Enabled = True
            timer.Interval = 20000

            AddHandler timer.Tick, Sub()
                                       frm.Close()
                                       timer.Dispose()
                                   End Sub


        Catch ex As Exception
            ModuleMessages.HandleAppError(ex)
        End Try
    End Sub

End Class
