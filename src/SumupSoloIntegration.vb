Imports IntraSell_DLL
Imports IntraSell_MQTT

''' <summary>
''' Implements the payment provider by starting a Solo checkout through SumupAPIClient. MQTT
''' messages received after InitProvider are turned into PurchaseOK, PurchaseFailed or
''' PurchaseTimeout events.
''' </summary>
Public Class SumupSoloIntegration
    Implements InterfacePaymentProvider
    Dim settings As ClassSettings = New ClassSettings

    Dim CALLBACK_URL_LIVE As String = "http://www.talsavik.example/sumup"
    Dim CALLBACK_URL_TEST As String = "http://localhost:62128/callback.aspx"
    Dim TEST_MODE As Boolean
    Dim CALLBACK_URL As String
    ''' <summary>
    ''' Set by SetAmount and Purchase. The button click pays this amount, and PurchaseOK reports it
    ''' whatever the incoming message says.
    ''' </summary>
    Dim current_amount As Decimal
    Dim current_currency As String
    Private btnPayment As Button
    Dim timer As Timer = New Timer()

    Public Event PurchaseFailed(reason As String) Implements InterfacePaymentProvider.PurchaseFailed
    Public Event PurchaseOK(Amount As Decimal) Implements InterfacePaymentProvider.PurchaseOK
    Public Event PurchaseTimeout() Implements InterfacePaymentProvider.PurchaseTimeout

    Public Event BalanceFailed(reason As String) Implements InterfacePaymentProvider.BalanceFailed
    Public Event BalanceOK(Amount As Decimal) Implements InterfacePaymentProvider.BalanceOK

    Public UcMqttSubscriber1 As ucMqttSubscriber
    ''' <summary>
    ''' Holds the last MQTT payload seen, and a message equal to it is ignored, including an
    ''' identical one for a later payment.
    ''' </summary>
    Dim LastCommandReceived As String = Nothing
    Sub New(_UcMqttSubscriber1 As ucMqttSubscriber)

        ' The subscriber must be assigned before InitProvider, which calls methods on it, so
        ' passing Nothing makes the constructor throw.
        UcMqttSubscriber1 = _UcMqttSubscriber1
        InitProvider()

    End Sub
    ''' <summary>
    ''' Balance, Cancel and DisposeProvider only write a log line, and none of them calls the API.
    ''' </summary>
    Sub Balance() Implements InterfacePaymentProvider.Balance
        WriteLog("Sumup:Balance")
    End Sub

    Sub Cancel(amount As Decimal) Implements InterfacePaymentProvider.Cancel
        WriteLog("Sumup:Cancel")
    End Sub

    Sub DisposeProvider() Implements InterfacePaymentProvider.DisposeProvider
        WriteLog("Sumup:DisposeProvider")

    End Sub

    Function GetBalanceButton() As Button Implements InterfacePaymentProvider.GetBalanceButton
        Return Nothing
    End Function

    Function GetPaymentButton() As Button Implements InterfacePaymentProvider.GetPaymentButton
        ModuleLog.WriteDebug("Sumup:GetPaymentButton")
        ' The button is built once and cached, so the Click handler is attached only once however
        ' often the host asks for the button.
        If btnPayment Is Nothing Then
            btnPayment = New Button With {
                                          .BackgroundImage = My.Resources.Resources.sumup,
                                          .BackgroundImageLayout = ImageLayout.Zoom,
                                          .Width = 85,
                                          .Height = 130,
                                          .TextAlign = ContentAlignment.BottomRight,
                                          .Text = "mit Sumup Solo"
                                          }
            AddHandler btnPayment.Click, AddressOf btnPayment_Click
        End If
        Return btnPayment
    End Function

    Private Sub btnPayment_Click(sender As Object, e As EventArgs)
        Try
            ModuleLog.WriteDebug("Sumup:btnPayment_Click")
            ' This inner Try only checks the MQTT link and colours the button: green when
            ' connected, orange after a reconnect attempt, red with no subscriber. Its errors are
            ' reported, and the purchase below still starts.
            Try

                If Not UcMqttSubscriber1 Is Nothing Then
                    If UcMqttSubscriber1.Status Then
                        WriteLog("MQTT Status is OK!")
                        btnPayment.BackColor = System.Drawing.Color.Green
                    Else
                        UcMqttSubscriber1.Connect()
                        WriteLog("Error: MQQT Client is not connected, MQTT Kommunikation mit Sumup ist gestört!")
                        btnPayment.BackColor = System.Drawing.Color.Orange
                    End If

                Else
                    WriteLog("Error: MQTT Subscriber is NICHT vorhanden! Kommunikation mit Sumup ist gestört!")
                    btnPayment.BackColor = System.Drawing.Color.Red
                End If


            Catch ex As Exception
                HandleAppError(ex, Nothing, True)
            End Try
            ' Uses the values given to SetAmount, and without a prior call they are 0 and Nothing.
            Purchase(current_amount, current_currency)


        Catch ex As Exception
            HandleAppError(ex, Nothing, False)
        End Try
    End Sub

    Sub InitProvider() Implements InterfacePaymentProvider.InitProvider
        ModuleLog.WriteDebug("Sumup:InitProvider")
        Dim mandant As String

        mandant = settings.Read("SUMUP.MANDANT")
        ' The third argument is built from the mandant, so M1 gives M1/sumup/response_payment.
        UcMqttSubscriber1.Konfiguriere("Sumup_Plugin_Client", mandant, mandant & "/sumup/response_payment")
        ' Each InitProvider call adds another handler. A second handler would receive the same
        ' payload again and be dropped by the LastCommandReceived check.
        AddHandler UcMqttSubscriber1.NewCommandDetected, AddressOf NewCommandDetected

    End Sub

    ''' <summary>
    ''' Wird von der Sumup Solo APP reingeCallbacked
    ''' </summary>
    ''' <param name="topic"></param>
    ''' <param name="command"></param>
    ''' <remarks></remarks>
    Private Sub NewCommandDetected(topic As String, command As String)
        Try
            ModuleLog.WriteLog($"NewCommandDetected {command}")
            If LastCommandReceived = command Then
                ModuleLog.WriteLog($"Ignore NewCommandDetected {command}")
                Exit Sub
            End If
            LastCommandReceived = command

            ' Matching is a case-insensitive substring test in this order, so a payload containing
            ' both success and failed counts as success. PurchaseFailed receives the lowercased
            ' payload.
            If command.ToLower.Contains("success") Then
                RaiseEvent PurchaseOK(current_amount)
            ElseIf command.ToLower.Contains("failed") Then
                RaiseEvent PurchaseFailed(command.ToLower)
            ElseIf command.ToLower.Contains("timeout") Then
                RaiseEvent PurchaseTimeout()
            Else
                ModuleLog.WriteLog($"Error: NOT handleded command {command}")
            End If


        Catch ex As Exception
            HandleAppError(ex, Nothing, False)
        End Try
    End Sub

    Public Sub SetAmount(amount As Decimal, currency As String) Implements InterfacePaymentProvider.SetAmount
        current_amount = amount
        current_currency = currency
    End Sub

    Sub Purchase(amount As Decimal, currency As String) Implements InterfacePaymentProvider.Purchase

        Try
            ModuleLog.WriteLog($"Purchase with Amount={amount} {currency}")

            current_amount = amount
            current_currency = currency

            'Copy from INIT
            Dim Client As SumupAPIClient = New SumupAPIClient

            ' The returned response or "Error: " string is discarded, so the outcome is learned
            ' only from the MQTT messages handled in NewCommandDetected, and other exceptions go
            ' to HandleAppError.
            Client.CheckoutWithSolo(current_amount, currency)

        Catch ex As Exception
            HandleAppError(ex, Nothing, False)
        End Try
    End Sub

#Region "SUMUP SOLO"

#End Region
End Class
