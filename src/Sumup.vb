Imports System.IO
Imports System.Net
Imports IntraSell_DLL
Imports System.Windows.Forms
Imports System.Diagnostics


Public Class Sumup
    Implements InterfacePaymentProvider
    ''' <summary>
    ''' settings is declared As Object, so every settings.read call is late-bound and reads the key
    ''' when the call runs. Changed settings therefore take effect on the next InitProvider or
    ''' status request.
    ''' </summary>
    Dim settings As Object = New ClassSettings
    Dim CALLBACK_URL_LIVE As String = "https://www.paybridge.example/sumup"
    Dim CALLBACK_URL_TEST As String = "http://localhost:62128/callback.aspx"

    ''' <summary>
    ''' TEST_MODE decides which of the two base URLs InitProvider copies into CALLBACK_URL.
    ''' InitProvider has to run before the timer fires, or the status URL is built without a base.
    ''' </summary>
    Dim TEST_MODE As Boolean
    Dim CALLBACK_URL As String
    ''' <summary>
    ''' Shared state written by SetAmount or Purchase and read by the click handler and by
    ''' StartPurchaseInBackground when it builds the status request.
    ''' </summary>
    Dim current_amount As Decimal
    Dim current_currency As String

    Dim btnPayment As Button
    ''' <summary>
    ''' This is a Windows Forms Timer, so Tick runs on the UI thread. It is used as a one-shot delay
    ''' before the status check.
    ''' </summary>
    Dim timer As Timer = New Timer


    Public Event PurchaseFailed(message As String) Implements InterfacePaymentProvider.PurchaseFailed
    Public Event PurchaseOK(amount As Decimal) Implements InterfacePaymentProvider.PurchaseOK
    Public Event PurchaseTimeout() Implements InterfacePaymentProvider.PurchaseTimeout

    Public Sub Balance() Implements InterfacePaymentProvider.Balance

    End Sub

    Public Event BalanceFailed(message As String) Implements InterfacePaymentProvider.BalanceFailed
    Public Event BalanceOK(amount As Decimal) Implements InterfacePaymentProvider.BalanceOK

    Public Sub Cancel(amount As Decimal) Implements InterfacePaymentProvider.Cancel

    End Sub

    Public Sub DisposeProvider() Implements InterfacePaymentProvider.DisposeProvider

    End Sub

    Public Function GetBalanceButton() As Button Implements InterfacePaymentProvider.GetBalanceButton
        Return Nothing
    End Function

    ''' <summary>
    ''' The button is created on the first call and the same instance is returned afterwards, so the
    ''' Click handler is attached only once.
    ''' </summary>
    Public Function GetPaymentButton() As Button Implements InterfacePaymentProvider.GetPaymentButton
        If btnPayment Is Nothing Then
            btnPayment = New Button With {
                .BackgroundImage = My.Resources.sumup,
                .BackgroundImageLayout = ImageLayout.Zoom,
                .Width = 85,
                .Height = 65,
                .TextAlign = ContentAlignment.BottomRight,
                .Text = "SUMUP"
            }
            AddHandler btnPayment.Click, AddressOf btnPayment_Click
        End If
        Return btnPayment
    End Function

    ''' <summary>
    ''' The click charges whatever amount was stored earlier, normally by SetAmount. InitProvider
    ''' runs first so the base URL and the Tick handler are in place before Purchase arms the timer.
    ''' </summary>
    Private Sub btnPayment_Click(sender As Object, e As EventArgs)
        Try
            InitProvider()
            Purchase(current_amount, current_currency)

        Catch ex As Exception
            HandleAppError(ex, Nothing, False)
        End Try

    End Sub

    ''' <summary>
    ''' The handler is removed and then added again because every click calls InitProvider. This
    ''' keeps exactly one Tick handler, so each tick runs the status check once, not once per
    ''' earlier call.
    ''' </summary>
    Public Sub InitProvider() Implements InterfacePaymentProvider.InitProvider
        TEST_MODE = settings.read("SUMUP.TEST_MODE")
        If TEST_MODE Then CALLBACK_URL = CALLBACK_URL_TEST Else CALLBACK_URL = CALLBACK_URL_LIVE
        RemoveHandler timer.Tick, AddressOf StartPurchaseInBackground
        AddHandler timer.Tick, AddressOf StartPurchaseInBackground
    End Sub

    ''' <summary>
    ''' No request is sent here. The method stores the amount and currency and arms the timer, so
    ''' the status check runs about 5000 ms later.
    ''' </summary>
    Public Sub Purchase(amount As Decimal, currency As String) Implements InterfacePaymentProvider.Purchase
        ModuleLog.WriteLog("Purchase Amount=" & amount & ", currency=" & currency)
        current_amount = amount
        current_currency = currency

        timer.Interval = 5000
        timer.Enabled = True

    End Sub

    Private Sub StartPurchaseInBackground()
        Try
            ' Checking Enabled and then stopping the timer straight away makes each Purchase
            ' produce at most one status check.
            If timer.Enabled = False Then Exit Sub
            timer.Stop()
            timer.Enabled = False
            ' Read blocks the UI thread until the response arrives. Any network or HTTP error
            ' lands in the Catch block and raises PurchaseFailed.
            Dim answer As String = Read(TransactionStatusRequest(current_amount, current_currency))
            ModuleLog.WriteLog("TransactionStatus=" & answer)
            ' The answer is matched exactly. A login request opens the login command in the
            ' default browser and fails the purchase. SUCCESSFUL raises PurchaseOK with the stored
            ' amount. Every other answer fails the purchase and shows a hint.
            If answer = "LOG_IN_SUMUP_FIRST" Then
                MsgBox("Sie müssen sich zuerst bei Sumup anmelden!")
                Dim CLIENT_ID = settings.read("SUMUP.CLIENT_ID")
                Dim CLIENT_SECRET = settings.read("SUMUP.CLIENT_SECRET")
                Process.Start(CALLBACK_URL & "?caller=IntraSell&command=LoginSumup&CLIENT_ID=" & CLIENT_ID & "&CLIENT_SECRET=" & CLIENT_SECRET)
                RaiseEvent PurchaseFailed(answer)
            ElseIf answer = "SUCCESSFUL" Then
                RaiseEvent PurchaseOK(current_amount)
            ElseIf answer = "FAILED" Then
                RaiseEvent PurchaseFailed(answer)
                MsgBox("Benutzen Sie die Sumup App am Handy um die Bezahlung abzuschliessen.", vbInformation)
            Else
                RaiseEvent PurchaseFailed("Unbekannter Status " & answer)
                MsgBox("Benutzen Sie die Sumup App am Handy um die Bezahlung abzuschliessen.", vbInformation)

            End If
        Catch ex As Exception
            RaiseEvent PurchaseFailed("Unbekannter Fehler " & ex.Message)
        End Try
    End Sub

    Public Sub SetAmount(amount As Decimal, currency As String) Implements InterfacePaymentProvider.SetAmount
        current_amount = amount
        current_currency = currency
    End Sub

    ''' <summary>
    ''' Everything from CLIENT_SECRET= to the end is masked before the URL is logged. InStr is
    ''' 1-based, so if the key starts at position 40, Left keeps 39 characters. Any parameters after
    ''' the secret are also left out of the log.
    ''' </summary>
    Public Function Read(requestURL As String) As String
        Dim logURL As String = requestURL
        Dim secretPos As Integer = InStr(logURL, "CLIENT_SECRET=")
        If secretPos > 0 Then logURL = Left(logURL, secretPos - 1) & "CLIENT_SECRET=***"
        ModuleLog.WriteLog("Call url " & logURL)
        Dim request As WebRequest = Net.HttpWebRequest.Create(requestURL)
        Using response As WebResponse = request.GetResponse()
            Using sr As New StreamReader(response.GetResponseStream())
                Return sr.ReadToEnd()
            End Using
        End Using
    End Function

    ''' <summary>
    ''' The amount is joined as text using current-culture conversion, so 12.5 may appear as "12,5".
    ''' CLIENT_SECRET is placed last so that Read's masking hides only that value.
    ''' </summary>
    Private Function TransactionStatusRequest(amount As Decimal, currency As String) As String
        ModuleLog.WriteLog("TransactionStatusRequest mit " & amount)
        Dim CLIENT_ID = settings.read("SUMUP.CLIENT_ID")
        Dim CLIENT_SECRET = settings.read("SUMUP.CLIENT_SECRET")

        Return CALLBACK_URL & "?caller=IntraSell&command=TransactionStatus&amount=" & amount & "&currency=" & currency & "&CLIENT_ID=" & CLIENT_ID & "&CLIENT_SECRET=" & CLIENT_SECRET
    End Function
End Class
