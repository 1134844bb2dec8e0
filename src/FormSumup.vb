' Configuration and test form for the SumUp card-payment integration: it loads and saves the SumUp
' credentials and options through ClassSettings, registers a payment provider, and shows QR codes
' that lead to the web payment pages. On load it starts the log, fills the controls from settings,
' registers exactly one provider chosen by the saved flags, and then renders the waiting-page QR
' code. The test buttons each create their own provider instance, separate from the registered
' one. Results of a test purchase arrive as PurchaseOK, PurchaseFailed or PurchaseTimeout events,
' which update the status labels and reset the wait cursor.
Imports IntraSell_DLL

Public Class FormSumup
    ''' <summary>
    ''' Shared store for every SUMUP.* key that this form reads and writes.
    ''' </summary>
    Dim settings As New ClassSettings
    ''' <summary>
    ''' Holds the provider registered in RegisterPaymentProvider; the test buttons do not use it.
    ''' </summary>
    Dim provider As InterfacePaymentProvider

    ''' <summary>
    ''' Sends a client-credentials token request through GetRemoteContent with a 10000 ms (10
    ''' second) timeout.
    ''' </summary>
    Public Sub Authorize()
        Dim url_token As String = "https://api.sumup.com/token "
        Dim response As String

        response = GetRemoteContent(url_token, 10000)


    End Sub

    ''' <summary>
    ''' POSTs a fixed form-encoded body to url and returns the response text. Web errors are
    ''' returned as a string starting with "Error: " rather than thrown, so callers must check that
    ''' prefix to tell failure from a real response.
    ''' </summary>
    Public Function GetRemoteContent(url As String, reqtimeout As Integer) As String
        Dim content As String = ""
        Dim requestStream As System.IO.Stream

        Dim hwr As System.Net.HttpWebRequest

        hwr = DirectCast(System.Net.HttpWebRequest.Create(url), System.Net.HttpWebRequest)

        ' *** Timeout is crucial on larger pages
        ' This is in MS - 1000 MS - 1 second
        hwr.Method = "POST"
        ' Timeout is in milliseconds, so 10000 means 10 seconds.
        hwr.Timeout = reqtimeout

        hwr.ContentType = "application/x-www-form-urlencoded"

        'POST DATA PASSED HERE
        requestStream = hwr.GetRequestStream()
        ' The body is always the client-credentials grant, whatever url is passed in.
        Dim bytes As Byte() = System.Text.Encoding.UTF8.GetBytes("grant_type=client_credentials")
        requestStream.Write(bytes, 0, bytes.Length)
        ' The body must be written and the stream closed before GetResponse is called. This
        ' happens outside the Try, so errors while connecting here propagate to the caller.
        requestStream.Close()

        ' Only WebException is caught. Any other exception from reading the response still
        ' propagates.
        Try
            Dim hwrc As System.Net.HttpWebResponse = DirectCast(hwr.GetResponse(), System.Net.HttpWebResponse)

            Dim objResponse As System.IO.StreamReader = New System.IO.StreamReader(hwrc.GetResponseStream)

            content = objResponse.ReadToEnd()
            objResponse.Close()
        Catch ex As System.Net.WebException
            If ex.Status = System.Net.WebExceptionStatus.Timeout Then
                content = "Error: The request has timed out"
            Else
                content = "Error: " & ex.Message
            End If
        End Try

        ' Returns the response body, or an "Error: ..." message after a timeout or other web
        ' failure.
        Return content
    End Function

    ''' <summary>
    ''' Fills the controls only when a client id has been saved; otherwise every control keeps its
    ''' designer default.
    ''' </summary>
    Private Sub ReadSettings()
        Try
            If settings.Read("SUMUP.CLIENT_ID") IsNot Nothing Then
                TextBoxClientId.Text = settings.Read("SUMUP.CLIENT_ID")
                TextBoxClientSecret.Text = settings.Read("SUMUP.CLIENT_SECRET")
                ' Setting Checked raises CheckedChanged when the value differs, which writes the
                ' same value back to settings.
                CheckBoxTestModus.Checked = CBool(settings.Read("SUMUP.TEST_MODE"))
                CheckBoxSDKIntegration.Checked = CBool(settings.Read("SUMUP.SDK_INTEGRATION"))
                TextBoxAffiliateKey.Text = settings.Read("SUMUP.AFFILIATE_KEY")
                TextBoxMandant1.Text = settings.Read("SUMUP.MANDANT")
                ' Both mandant boxes show the same stored value; each box is saved back by a
                ' different path.
                TextBoxMandant.Text = settings.Read("SUMUP.MANDANT")

                ' The autostart flag comes from a separate variable store with "False" as its
                ' default. Its own empty catch means a failure here does not skip the fields
                ' already loaded.
                Try
                    CheckBoxAktivieren.Checked = CBool(FunctionsVars.VarValue_Default("SUMUP autostart", "False"))
                Catch ex As Exception

                End Try

            End If

        Catch ex As Exception
            ModuleMessages.HandleAppError(ex, Nothing, False)
        End Try
    End Sub

    ''' <summary>
    ''' Writes every credential and option back under its SUMUP.* key.
    ''' </summary>
    Private Sub ButtonSave_Click(sender As Object, e As EventArgs) Handles ButtonSave.Click
        Try
            settings.Write("SUMUP.CLIENT_ID", TextBoxClientId.Text)
            settings.Write("SUMUP.CLIENT_SECRET", TextBoxClientSecret.Text)
            settings.Write("SUMUP.TEST_MODE", CheckBoxTestModus.Checked)
            settings.Write("SUMUP.SDK_INTEGRATION", CheckBoxSDKIntegration.Checked)
            settings.Write("SUMUP.AFFILIATE_KEY", TextBoxAffiliateKey.Text)
            ' The mandant is taken from TextBoxMandant1 here. TextBoxMandant saves the same key on
            ' its Validated event.
            settings.Write("SUMUP.MANDANT", TextBoxMandant1.Text)

            MessageBox.Show("Einstellungen gespeichert!", "Ok", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Catch ex As Exception
            ModuleMessages.HandleAppError(ex, Nothing, False)
        End Try

    End Sub

    ''' <summary>
    ''' Starts a test purchase with a fresh Sumup client, using the amount typed in EUR.
    ''' </summary>
    Private Sub ButtonTest_Click(sender As Object, e As EventArgs) Handles ButtonTest.Click
        Try

            ' The wait cursor stays on until one of the three purchase events fires, or until an
            ' exception is caught below.
            Me.Cursor = Cursors.WaitCursor

            ' A non-numeric amount throws here; the catch then resets the cursor and reports the
            ' error.
            Dim amount As Decimal = Decimal.Parse(TextBoxAmount.Text)
            LabelStatus1.Text = "Purchase " & amount & " EUR"

            Dim sumupClient As Sumup = New Sumup()
            sumupClient.InitProvider()
            ' Handlers must be attached before Purchase so that no result event is missed.
            AddHandler sumupClient.PurchaseOK, AddressOf sumupClient_PurchaseOK
            AddHandler sumupClient.PurchaseFailed, AddressOf sumupClient_PurchaseFailed
            AddHandler sumupClient.PurchaseTimeout, AddressOf sumupClient_PurchaseTimeout

            sumupClient.SetAmount(amount, "EUR")
            sumupClient.Purchase(amount, "EUR")

        Catch ex As Exception
            Me.Cursor = Cursors.Default
            ModuleMessages.HandleAppError(ex, Nothing, False)
        End Try
    End Sub

    ''' <summary>
    ''' The log is started first so that RegisterPaymentProvider can write to it. Settings are
    ''' loaded before the QR code, which reads the mandant.
    ''' </summary>
    Private Sub FormSumup_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            ModuleLog.Init("Sumup.log")

            ReadSettings()

            RegisterPaymentProvider()

            Me.BuildQRCode()

        Catch ex As Exception
            ModuleMessages.HandleAppError(ex, Nothing, False)
        End Try
    End Sub

    Private Sub BuildQRCode()
        Try
            Dim mandant As String = settings.Read("SUMUP.MANDANT")

            Dim codeGen As New QRCoder.QRCodeUtil
            ' If no mandant is stored, & treats Nothing as an empty string, so the parameter is
            ' left empty.
            Dim content As String = "https://talsavik.net/sumup/WaitPayment.aspx?mandant=" & mandant
            Dim qrcode As Bitmap

            qrcode = codeGen.RenderQrCode(content)

            PictureBoxQRCode.BackgroundImage = qrcode
            Label1QRCodeLink.Text = content

        Catch ex As Exception
            ModuleMessages.HandleAppError(ex, Nothing, False)
        End Try

    End Sub

    ''' <summary>
    ''' Saves the test-mode flag as soon as it changes, without waiting for Save.
    ''' </summary>
    Private Sub CheckBoxTestModus_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBoxTestModus.CheckedChanged
        settings.Write("SUMUP.TEST_MODE", CheckBoxTestModus.Checked)
    End Sub

    ''' <summary>
    ''' Mirrors the main status label onto the second one shown next to the test controls.
    ''' </summary>
    Private Sub CopyLabelStatus()
        LabelStatus1.Text = LabelStatus.Text
        LabelStatus1.ForeColor = LabelStatus.ForeColor
    End Sub

    'Cross Thread Access to Controls https://stackoverflow.com/questions/36919470/invokerequired-causes-error-when-wrapping-function-in-invoke
    Private Sub sumupClient_PurchaseOK(amount As Decimal)
        ' Purchase events may arrive on a non-UI thread, so the label updates are marshalled to
        ' the UI thread through Invoke, which blocks until they finish.
        LabelStatus.Invoke(Sub()
                               LabelStatus.Text = "Erfolgreich bezahlt!"
                               LabelStatus.ForeColor = Color.Green

                               CopyLabelStatus()

                               Me.Cursor = Cursors.Default
                           End Sub)

    End Sub

    ''' <summary>
    ''' Shows the failure reason reported by the provider in red.
    ''' </summary>
    Private Sub sumupClient_PurchaseFailed(reason As String)
        LabelStatus.Invoke(Sub()
                               LabelStatus.Text = "Transaktion fehlgeschlagen: " & reason
                               LabelStatus.ForeColor = Color.Red

                               CopyLabelStatus()
                               Me.Cursor = Cursors.Default
                           End Sub)
    End Sub

    ''' <summary>
    ''' Reports a purchase that got no result within the provider's time limit.
    ''' </summary>
    Private Sub sumupClient_PurchaseTimeout()
        LabelStatus.Invoke(Sub()
                               LabelStatus.Text = "Transaktion Timeout!"
                               LabelStatus.ForeColor = Color.Red

                               CopyLabelStatus()
                               Me.Cursor = Cursors.Default
                           End Sub)

    End Sub
    Private Sub ButtonBezahlen_Click(sender As Object, e As EventArgs) Handles ButtonBezahlen.Click

    End Sub

    ''' <summary>
    ''' Opens the developer page in the default browser so that client credentials can be set up.
    ''' </summary>
    Private Sub ButtonClientEinrichten_Click(sender As Object, e As EventArgs) Handles ButtonClientEinrichten.Click
        Dim url As String = "https://me.sumup.com/en-us/developers"

        System.Diagnostics.Process.Start(url)

    End Sub

    ''' <summary>
    ''' Picks one provider by precedence: the SDK flag wins, then the solo flag, and otherwise the
    ''' plain Sumup client. Failures are only logged, not shown to the user.
    ''' </summary>
    Private Sub RegisterPaymentProvider()
        Try

            ModuleLog.WriteLog("SUMUP.RegisterPaymentProvider")
            Dim boolUseSDK As Boolean

            boolUseSDK = CBool(settings.Read("SUMUP.SDK_INTEGRATION"))

            If boolUseSDK Then
                provider = New SumupSDKIntegration(Me.UcMqttSubscriber1)

                PaymentProviderRegistry.RegisterPaymentProvider(provider)

                'QRC
                Dim qrcode As New QRCoder.QRCodeUtil()

                ' The payment-link QR code is built for an amount of 12.3.
                Dim link As String = CType(provider, SumupSDKIntegration).BuildPaymentLink(12.3D)
                PictureBoxQRCodePaymentLink.BackgroundImage = qrcode.RenderQrCode(link)
            ElseIf CBool(If(settings.Read(SumupSettings.SUMUP_SOLO_INTEGRATION), "False")) Then
                ' Reached only when the SDK flag is false; an unset solo key counts as "False".
                provider = New SumupSoloIntegration(Me.UcMqttSubscriber1)
                PaymentProviderRegistry.RegisterPaymentProvider(provider)
            Else
                provider = New Sumup()

                PaymentProviderRegistry.RegisterPaymentProvider(provider)
            End If
        Catch ex As Exception
            ' A failed registration leaves provider unset or unregistered, and the form still
            ' finishes loading.
            ModuleLog.WriteLog("SUMUP.RegisterPaymentProvider Failed" & ex.Message)
            ModuleLog.WriteLog(ex)
        End Try

    End Sub
    ''' <summary>
    ''' Stores autostart in the variable store, not in ClassSettings; errors are ignored.
    ''' </summary>
    Private Sub CheckBoxAktivieren_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBoxAktivieren.CheckedChanged
        Try
            FunctionsVars.SetVarValue("SUMUP autostart", CheckBoxAktivieren.Checked)
        Catch ex As Exception

        End Try
    End Sub

    Private Sub ButtonIntraSell2Sumup_Click(sender As Object, e As EventArgs) Handles ButtonIntraSell2Sumup.Click
        Dim url As String = "https://talsavik.net/index.php/downloads"

        System.Diagnostics.Process.Start(url)
    End Sub

    ''' <summary>
    ''' Saves the mandant once the box has passed validation, usually when focus leaves it.
    ''' </summary>
    Private Sub TextBoxMandant_Validated(sender As Object, e As EventArgs) Handles TextBoxMandant.Validated
        Try
            settings.Write("SUMUP.MANDANT", TextBoxMandant.Text)
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Same flow as ButtonTest_Click, but uses the SDK integration bound to the form's MQTT
    ''' subscriber control.
    ''' </summary>
    Private Sub ButtonTestSDK_Click(sender As Object, e As EventArgs) Handles ButtonTestSDK.Click
        Try
            Me.Cursor = Cursors.WaitCursor

            Dim amount As Decimal = Decimal.Parse(TextBoxAmount.Text)
            LabelStatus1.Text = "Purchase " & amount & " EUR"


            ' This instance is separate from the registered provider and gets its own event
            ' handlers.
            Dim sumupProvider As New SumupSDKIntegration(Me.UcMqttSubscriber1)
            sumupProvider.InitProvider()
            AddHandler sumupProvider.PurchaseOK, AddressOf sumupClient_PurchaseOK
            AddHandler sumupProvider.PurchaseFailed, AddressOf sumupClient_PurchaseFailed
            AddHandler sumupProvider.PurchaseTimeout, AddressOf sumupClient_PurchaseTimeout

            sumupProvider.SetAmount(amount, "EUR")
            sumupProvider.Purchase(amount, "EUR")

        Catch ex As Exception
            Me.Cursor = Cursors.Default
            ModuleMessages.HandleAppError(ex, Nothing, False)
        End Try
    End Sub

    Private Sub ButtonTestLink_Click(sender As Object, e As EventArgs) Handles ButtonTestLink.Click
        ' Starts the SDK test purchase first, then opens a browser payment link for the same
        ' amount.
        Me.ButtonTestSDK_Click(Nothing, Nothing)

        Try
            'Pay with Link

            Dim mandant As String = settings.Read("SUMUP.MANDANT")
            Dim amount As Decimal = Decimal.Parse(TextBoxAmount.Text)
            Dim affiliateKey As String = settings.Read("SUMUP.AFFILIATE_KEY")

            Dim appId As String = "YOUR_APP_ID"
            Dim payParam As String

            ' ToString follows the current culture, so under a comma-decimal culture 12,50 becomes
            ' "12.50".
            Dim total As String = amount.ToString().Replace(",", ".")
            Dim title As String = "IntraSell Kassa"
            Dim phone As String = "+431234567890"
            Dim email As String = "payment@talsavik.net"

            Dim paymentLink As String

            ' The same total string fills both the amount and the total parameters.
            payParam = String.Format("mandant={0}&affiliate-key={1}&app-id={2}&amount={3}&total={4}&title={5}&receipt-mobilephone={6}&receipt-email={7}",
               mandant, affiliateKey, appId, total, total, title, phone, email)

            paymentLink = "https://talsavik.net/sumup/StartPayment.aspx?" & payParam
            System.Diagnostics.Process.Start(paymentLink)
        Catch ex As Exception
            ModuleMessages.HandleAppError(ex, Nothing, False)
        End Try

    End Sub

    ''' <summary>
    ''' Opens the page in the default browser.
    ''' </summary>
    Private Sub LinkLabel1_Click(sender As Object, e As EventArgs)

        System.Diagnostics.Process.Start("https://weborder/be/sumup")
    End Sub

    Private Sub Label9_Click(sender As Object, e As EventArgs)

    End Sub
End Class
