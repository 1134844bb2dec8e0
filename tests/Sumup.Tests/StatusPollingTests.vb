Imports System.Net
Imports IntraSell_DLL

Public Class StatusPollingTests
    ''' <summary>
    ''' Local bridge address shared by CallBridge and the prefix redirect below.
    ''' </summary>
    Private Const Bridge As String = "http://localhost:62128/"

    ''' <summary>
    ''' The response is discarded. These calls only set up bridge state, such as a login or queued
    ''' confirmations, before the form asks.
    ''' </summary>
    Private Shared Sub CallBridge(pathAndQuery As String)
        Using client As New WebClient()
            client.DownloadString(Bridge & pathAndQuery)
        End Using
    End Sub

    Private Shared Function Pay(form As FormSumup, amount As String) As String
        Find(Of TextBox)(form, "TextBoxAmount").Text = amount
        Dim status As Label = Find(Of Label)(form, "LabelStatus1")
        ' Clearing the label keeps the wait from matching the result of an earlier Pay.
        status.Text = ""
        ClosingDialogs(form, Sub()
                                 Find(Of Button)(form, "ButtonTest").PerformClick()
                                 ' The wait lasts up to 8000 ms. If no final text appears, Pay
                                 ' returns whatever the label shows, so the caller's assert fails
                                 ' with that text.
                                 PumpUntil(Function() status.Text.StartsWith("Transaktion") OrElse status.Text.StartsWith("Erfolg"), 8000)
                             End Sub)
        Return status.Text
    End Function

    <Fact>
    Public Sub J5_TestAsksTheBridgeForTheStatusAfterFiveSeconds()
        Fresh("SUMUP.CLIENT_ID", "c5", "SUMUP.CLIENT_SECRET", "s5", "SUMUP.TEST_MODE", "True", "SUMUP.SDK_INTEGRATION", "False")
        ' The login uses the same id and secret the settings hold. SUCCESSFUL is queued for 5.50
        ' and FAILED for 6.60; 7.70 gets nothing and comes back PENDING.
        CallBridge("callback.aspx?caller=IntraSell&command=LoginSumup&CLIENT_ID=c5&CLIENT_SECRET=s5")
        CallBridge("ConfirmPayment.aspx?amount=5.50&currency=EUR&status=SUCCESSFUL")
        CallBridge("ConfirmPayment.aspx?amount=6.60&currency=EUR&status=FAILED")
        ' The status query writes the amount with a comma, 1,11. Only that request is routed to
        ' localhost:9, where the form gets no usable status and reports Unbekannter Fehler.
        WebRequest.RegisterPrefix(Bridge & "callback.aspx?caller=IntraSell&command=TransactionStatus&amount=1,11", New Host.LocalRedirect("http://localhost:9"))
        Using form As FormSumup = OpenForm()
            Find(Of TabControl)(form, "TabControl1").SelectedIndex = 1
            Assert.Equal("Erfolgreich bezahlt!", Pay(form, "5,50"))
            Assert.Equal("Transaktion fehlgeschlagen: FAILED", Pay(form, "6,60"))
            Assert.Equal("Transaktion fehlgeschlagen: Unbekannter Status PENDING", Pay(form, "7,70"))
            Assert.StartsWith("Transaktion fehlgeschlagen: Unbekannter Fehler", Pay(form, "1,11"))

            ' The log must hold the status query with the secret masked as ***, and the secret s5
            ' must appear nowhere in it.
            Dim log As String = File.ReadAllText(Path.Combine(Folder, "Sumup.log"))
            Assert.Contains("command=TransactionStatus&amount=5,50&currency=EUR&CLIENT_ID=c5&CLIENT_SECRET=***", log)
            Assert.DoesNotContain("s5", log)

            ' The bridge answers LOG_IN_SUMUP_FIRST for a client id it never logged in. The form
            ' reports that as a failure and writes it to the log.
            Call New ClassSettings().Write("SUMUP.CLIENT_ID", "not-logged-in")
            Assert.StartsWith("Transaktion fehlgeschlagen: ", Pay(form, "5,50"))
            Assert.Contains("TransactionStatus=LOG_IN_SUMUP_FIRST", File.ReadAllText(Path.Combine(Folder, "Sumup.log")))
        End Using
    End Sub

    <Fact>
    Public Sub AmountThatDoesNotParseStartsNoPurchase()
        Fresh("SUMUP.TEST_MODE", "True")
        Using form As FormSumup = OpenForm()
            Find(Of TabControl)(form, "TabControl1").SelectedIndex = 1
            Find(Of TextBox)(form, "TextBoxAmount").Text = "abc"
            ' ClosingDialogs returns the dismissed dialogs, and exactly one, "Fehler", must
            ' appear.
            Dim dialogs As List(Of String) = ClosingDialogs(form, Sub() Find(Of Button)(form, "ButtonTest").PerformClick())
            Assert.Equal({"Fehler"}, dialogs)
            ' The label keeps its initial "Status" text and the log has no Purchase Amount entry,
            ' so no purchase started.
            Assert.Equal("Status", Find(Of Label)(form, "LabelStatus1").Text)
            Assert.DoesNotContain("Purchase Amount", File.ReadAllText(Path.Combine(Folder, "Sumup.log")))
        End Using
    End Sub

    <Fact>
    Public Sub J9_RegisteredSumupProviderPaysFromTheHostsCheckout()
        ' With SDK off, the registered provider is the bridge-backed one. The SUCCESSFUL
        ' confirmation for 8.80 is queued before the click.
        Fresh("SUMUP.CLIENT_ID", "c9", "SUMUP.CLIENT_SECRET", "s9", "SUMUP.TEST_MODE", "True", "SUMUP.SDK_INTEGRATION", "False")
        CallBridge("callback.aspx?caller=IntraSell&command=LoginSumup&CLIENT_ID=c9&CLIENT_SECRET=s9")
        CallBridge("ConfirmPayment.aspx?amount=8.80&currency=EUR&status=SUCCESSFUL")
        Using form As FormSumup = OpenForm(), checkout As Form = Host.Program.BuildCheckout()
            checkout.Show()
            Find(Of TextBox)(checkout, "TextBoxAmount").Text = "8,80"
            Find(Of Button)(checkout, "ButtonSetAmount").PerformClick()
            PaymentProviderRegistry.Providers.Single().GetPaymentButton().PerformClick()
            ' The wait is 8000 ms, the same as Pay allows, since the outcome comes through the
            ' bridge status query rather than a phone reply.
            Assert.True(PumpUntil(Function() Find(Of Label)(checkout, "LabelOutcome").Text = "Bezahlt: 8,80 EUR", 8000))
        End Using
    End Sub
End Class
