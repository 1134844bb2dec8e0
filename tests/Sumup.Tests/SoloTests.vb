Imports System.Drawing
Imports System.Net
Imports IntraSell_DLL
Imports Newtonsoft.Json.Linq

Public Class SoloTests
    ''' <summary>Redirects the SumUp API as the start program does and takes a new access token from it.</summary>
    Private Shared Function NewApiKey() As String
        ' The redirect runs before the WebClient is built, so the token POST goes wherever the
        ' start program sends SumUp traffic.
        Host.Program.RedirectSumupApi()
        Using client As New WebClient()
            client.Headers(HttpRequestHeader.ContentType) = "application/x-www-form-urlencoded"
            ' This is a client-credentials grant, and only access_token is read. If the answer
            ' lacks that field, ToString on Nothing throws here.
            Return JObject.Parse(client.UploadString("https://api.sumup.com/token", "grant_type=client_credentials&client_id=test&client_secret=test"))("access_token").ToString()
        End Using
    End Function

    <Fact>
    Public Sub J11_PairListAndDeleteTheSoloReader()
        ' Ticks make the merchant id new on every run, so readers paired by earlier runs are not
        ' listed under it.
        Fresh("SUMUP.MERCHANT_ID", "M11-" & DateTime.Now.Ticks, "SUMUP.API_SKEY", NewApiKey(), "SUMUP.SOLO_PAIR_CODE", "PAIR11")
        Dim api As New SumupAPIClient()
        Dim paired As JObject = JObject.Parse(api.PairSoloReader())
        Assert.Equal("TALSAVIK", paired("name").ToString())
        ' The listing must return the same id as the pair answer, that is, the reader just paired.
        Dim readerId As String = api.GetSumupSoloReaderId()
        Assert.Equal(paired("id").ToString(), readerId)

        ' The delete call takes no argument, so the reader id is stored in settings first.
        Call New ClassSettings().Write("SUMUP.SOLO_READER_ID", readerId)
        ' The first delete answers "{}". The second one, for the reader now gone, returns text
        ' starting "Error: " rather than throwing.
        Assert.Equal("{}", api.DeleteSumupSoloReader())
        Assert.StartsWith("Error: ", api.DeleteSumupSoloReader())
        ' A bad API key also comes back as "Error: " text from the reader lookup.
        Call New ClassSettings().Write("SUMUP.API_SKEY", "wrong")
        Assert.StartsWith("Error: ", api.GetSumupSoloReaderId())
    End Sub

    <Fact>
    Public Sub J10_RegisteredSoloProviderPostsTheCheckoutAndTakesThePhonesReply()
        Dim merchant As String = "M10-" & DateTime.Now.Ticks
        ' SDK off and Solo on leaves the Solo provider as the single registered one, which Single
        ' and DirectCast below need.
        Fresh("SUMUP.MERCHANT_ID", merchant, "SUMUP.API_SKEY", NewApiKey(), "SUMUP.SOLO_PAIR_CODE", "PAIR10",
              "SUMUP.MANDANT", "m10", "SUMUP.SDK_INTEGRATION", "False", "SUMUP.SOLO_INTEGRATION", "True")
        Dim api As New SumupAPIClient()
        api.PairSoloReader()
        ' The reader id found after pairing is stored in settings before the checkout runs.
        Call New ClassSettings().Write("SUMUP.SOLO_READER_ID", api.GetSumupSoloReaderId())

        Using phone As New Phone("m10"), form As FormSumup = OpenForm(), checkout As Form = Host.Program.BuildCheckout()
            checkout.Show()
            ' No amount is typed, so 5.50 is used. It is sent as value 550 with minor_unit 2 (5.50
            ' × 100 = 550).
            Find(Of Button)(checkout, "ButtonSetAmount").PerformClick()
            Dim pay As Button = DirectCast(PaymentProviderRegistry.Providers.Single(), SumupSoloIntegration).GetPaymentButton()
            pay.PerformClick()
            Assert.Equal(Color.Green, pay.BackColor)
            ' The merchant id is unique to this run, so the last log line naming its readers path
            ' is this checkout's POST.
            Dim received As String = File.ReadAllLines(Environment.GetEnvironmentVariable("BRIDGE_LOG")).Last(Function(l) l.Contains(merchant & "/readers/"))
            Assert.Contains("/checkout {""total_amount"":{ ""value"" : ""550"", ""currency"" : ""EUR"", ""minor_unit"" : 2 }, ""return_url"": ""https://", received)
            Assert.Contains("ConfirmPayment.aspx?foreign-tx-id=m10_5.50_", received)
            Assert.Contains("-> 201 { ""data"": { ""client_transaction_id"": ", received)

            ' A bare "success" with no amount is enough; the label takes 5,50 from the checkout.
            phone.Reply("success")
            Assert.True(PumpUntil(Function() Find(Of Label)(checkout, "LabelOutcome").Text = "Bezahlt: 5,50 EUR"))
        End Using
    End Sub

    <Fact>
    Public Sub J13_TokenRequestThatNamesNoClientComesBackAsErrorText()
        Fresh()
        Host.Program.RedirectSumupApi()
        Using form As FormSumup = OpenForm()
            ' The URL has a trailing space and no client is named. The 401 comes back as "Error: "
            ' text carrying the code, not as an exception.
            Dim answer As String = form.GetRemoteContent("https://api.sumup.com/token ", 10000)
            Assert.StartsWith("Error: ", answer)
            Assert.Contains("401", answer)
        End Using
    End Sub
End Class
