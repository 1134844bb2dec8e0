Imports System.Drawing
Imports IntraSell_DLL

''' <summary>
''' Each test pairs FormSumup with a Phone built from the same mandant given to Fresh. Requests the
''' form publishes for that mandant reach the test through the Phone, and Phone.Reply sends answers
''' back to the form.
''' </summary>
Public Class SdkTests
    <Fact>
    Public Sub J6_TestWithSdkPublishesTheRequestAndShowsThePhonesReply()
        Fresh("SUMUP.MANDANT", "m6", "SUMUP.AFFILIATE_KEY", "aff6")
        Using phone As New Phone("m6"), form As FormSumup = OpenForm()
            ' The test switches to the second tab before using the buttons on it.
            Find(Of TabControl)(form, "TabControl1").SelectedIndex = 1
            Find(Of Button)(form, "ButtonTestSDK").PerformClick()
            Dim request = phone.WaitForRequest()
            Dim link As String = request("sumupPaymentLink").ToString()
            ' No amount is typed, so the default 5.50 shows up twice: in the id prefix m6_5.50_
            ' and in amount=5.50. The id goes on past its last underscore, so only its start is
            ' checked.
            Assert.StartsWith("sumupmerchant://pay/1.0?foreign-tx-id=m6_5.50_", link)
            Assert.Contains("&affiliate-key=aff6&", link)
            Assert.Contains("&amount=5.50&", link)
            Assert.Equal(5.5D, request("amount").ToObject(Of Decimal)())
            ' Besides publishing the request, the click must open an Achtung dialog that hosts a
            ' ucSumupHilfe control.
            Assert.Contains(Application.OpenForms.OfType(Of Achtung)(), Function(a) a.Controls.OfType(Of ucSumupHilfe)().Any())

            Dim status As Label = Find(Of Label)(form, "LabelStatus")
            phone.Reply("success 5.50")
            Assert.True(PumpUntil(Function() status.Text = "Erfolgreich bezahlt!"))
            Assert.Equal(Color.Green, status.ForeColor)
            phone.Reply("FAILED card declined")
            ' The status word in the reply is lowercased for display, so "FAILED card declined"
            ' shows as "failed card declined" in red.
            Assert.True(PumpUntil(Function() status.Text = "Transaktion fehlgeschlagen: failed card declined"))
            Assert.Equal(Color.Red, status.ForeColor)
            phone.Reply("timeout")
            Assert.True(PumpUntil(Function() status.Text = "Transaktion Timeout!"))

            ' The earlier timeout reply ended the exchange. Later replies, timeout or success,
            ' must leave this marker text in place.
            status.Text = "unchanged"
            phone.Reply("timeout")
            phone.Reply("success 9.99")
            ' A condition that never holds makes PumpUntil pump messages for the full 500 ms,
            ' which gives any late reply time to reach the label before the check.
            PumpUntil(Function() False, 500)
            Assert.Equal("unchanged", status.Text)
        End Using
    End Sub

    <Fact>
    Public Sub J7_TestWithWebLinkSendsTheSdkRequestFirst()
        Fresh("SUMUP.MANDANT", "m7")
        Using phone As New Phone("m7"), form As FormSumup = OpenForm()
            Find(Of TabControl)(form, "TabControl1").SelectedIndex = 1
            Dim button As Button = Find(Of Button)(form, "ButtonTestLink")
            ' ClosingDialogs dismisses the dialogs the link button raises, so the click cannot
            ' block while the SDK request is checked.
            ClosingDialogs(form, Sub() button.PerformClick())
            Assert.Contains("&amount=5.50&", phone.WaitForRequest()("sumupPaymentLink").ToString())

            ' An amount that does not parse must be handled inside the click. Record.Exception
            ' returns Nothing only if nothing escapes.
            Find(Of TextBox)(form, "TextBoxAmount").Text = "abc"
            ClosingDialogs(form, Sub() Assert.Null(Record.Exception(Sub() button.PerformClick())))
        End Using
    End Sub

    <Fact>
    Public Sub J9_RegisteredSdkProviderPaysFromTheHostsCheckout()
        Fresh("SUMUP.MANDANT", "m9", "SUMUP.SDK_INTEGRATION", "True")
        ' With SDK_INTEGRATION True this provider is the only one registered, which Single relies
        ' on; Single throws for zero or several.
        Using phone As New Phone("m9"), form As FormSumup = OpenForm(), checkout As Form = Host.Program.BuildCheckout()
            checkout.Show()
            ' The checkout takes "7,20" with a comma. The link carries 7.20 with a dot, and the
            ' outcome label shows 7,20 EUR again.
            Find(Of TextBox)(checkout, "TextBoxAmount").Text = "7,20"
            Find(Of Button)(checkout, "ButtonSetAmount").PerformClick()
            PaymentProviderRegistry.Providers.Single().GetPaymentButton().PerformClick()
            Assert.Contains("&amount=7.20&", phone.WaitForRequest()("sumupPaymentLink").ToString())
            phone.Reply("success 7.20")
            Assert.True(PumpUntil(Function() Find(Of Label)(checkout, "LabelOutcome").Text = "Bezahlt: 7,20 EUR"))
        End Using
    End Sub

    <Fact>
    Public Sub J12_PaymentLinksCarryTheStoredSettings()
        Fresh("SUMUP.MANDANT", "m12", "SUMUP.AFFILIATE_KEY", "aff12", "SUMUP.SDK_INTEGRATION", "True")
        Using form As FormSumup = OpenForm()
            Dim provider = DirectCast(PaymentProviderRegistry.Providers.Single(), SumupSDKIntegration)
            ' The amount is formatted as passed, so 12.3D gives 12.3, not 12.30, in the id, amount
            ' and total.
            Dim link As String = provider.BuildPaymentLink(12.3D)
            Assert.StartsWith("sumupmerchant://pay/1.0?foreign-tx-id=m12_12.3_", link)
            Assert.Contains("&affiliate-key=aff12&app-id=YOUR_SUMUP_APP_ID&amount=12.3&total=12.3&currency=EUR&", link)
            ' The IntraSell link goes through StartPayment.aspx with the mandant first, then the
            ' same affiliate, app id, amount and total fields.
            Assert.Contains("/StartPayment.aspx?mandant=m12&affiliate-key=aff12&app-id=YOUR_SUMUP_APP_ID&amount=8.5&total=8.5&",
                            provider.BuildIntraSellPaymentLink(8.5D))
        End Using
    End Sub
End Class
