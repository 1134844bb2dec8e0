' Stand-in for the payment bridge that the Sumup provider polls (test mode: http://localhost:62128/callback.aspx)
' and for the SumUp REST API (https://api.sumup.com/, sent here by the start program and the tests).
' It keeps its state from the calls it gets: which clients logged in (LoginSumup), what the phone
' app reported for each amount and currency (ConfirmPayment.aspx), the access tokens it issued
' (/token) and each merchant's paired readers.
Module Bridge
    ReadOnly loggedIn As New HashSet(Of String)
    ReadOnly payments As New Dictionary(Of String, String)
    ReadOnly tokens As New HashSet(Of String)
    ReadOnly merchants As New Dictionary(Of String, List(Of JObject))

    Sub Main()
        Dim listener As New HttpListener()
        listener.Prefixes.Add("http://localhost:62128/")
        listener.Start()
        Console.WriteLine("Bridge stand-in listening on http://localhost:62128/")
        Do
            Dim context As HttpListenerContext = listener.GetContext()
            Dim status As Integer = 200
            Dim answer As String
            Dim body As String = New StreamReader(context.Request.InputStream).ReadToEnd()
            Try
                answer = Handle(context.Request, body, status)
            Catch ex As Exception
                status = 400
                answer = "Error: " & ex.Message
            End Try
            Console.WriteLine($"{context.Request.HttpMethod} {context.Request.Url.PathAndQuery} {Regex.Replace(body, "\s+", " ")} -> {status} {Regex.Replace(answer, "\s+", " ")}")
            Dim bytes As Byte() = Text.Encoding.UTF8.GetBytes(answer)
            context.Response.StatusCode = status
            context.Response.OutputStream.Write(bytes, 0, bytes.Length)
            context.Response.Close()
        Loop
    End Sub

    Function Handle(request As HttpListenerRequest, body As String, ByRef status As Integer) As String
        Dim query = request.QueryString
        If request.Url.AbsolutePath = "/token" AndAlso request.HttpMethod = "POST" Then Return Token(body, status)
        Dim api As Match = Regex.Match(request.Url.AbsolutePath, "^/v0\.1/merchants/([^/]+)/readers(?:/([^/]+)(/checkout)?)?$")
        If api.Success Then Return Readers(request, body, api, status)
        Select Case request.Url.AbsolutePath.ToLowerInvariant()
            Case "/callback.aspx"
                Dim client As String = query("CLIENT_ID") & vbTab & query("CLIENT_SECRET")
                Select Case query("command")
                    Case "LoginSumup"
                        loggedIn.Add(client)
                        Return "LOGGED_IN"
                    Case "TransactionStatus"
                        If Not loggedIn.Contains(client) Then Return "LOG_IN_SUMUP_FIRST"
                        Dim reported As String = Nothing
                        Return If(payments.TryGetValue(PaymentKey(query), reported), reported, "PENDING")
                End Select
            Case "/confirmpayment.aspx"
                Dim reported As String = query("status")
                If reported <> "SUCCESSFUL" AndAlso reported <> "FAILED" Then Exit Select
                payments(PaymentKey(query)) = reported
                Return "OK"
        End Select
        status = 404
        Return "Error: unknown request"
    End Function

    ''' <summary>POST /token (client_credentials): a new access token for a request that names its client.</summary>
    Function Token(body As String, ByRef status As Integer) As String
        Dim fields = body.Split("&"c).Select(Function(f) f.Split("="c)).Where(Function(f) f.Length = 2).ToDictionary(Function(f) f(0), Function(f) Uri.UnescapeDataString(f(1)))
        ' Only client_id and grant_type are checked here, so any client_secret or none gets a
        ' token, whereas SumUp's token endpoint rejects a client whose secret is wrong.
        If Not fields.ContainsKey("client_id") OrElse Not fields.Contains(New KeyValuePair(Of String, String)("grant_type", "client_credentials")) Then
            status = 401
            Return "{""error"":""invalid_client""}"
        End If
        Dim issued As String = Guid.NewGuid().ToString("N")
        tokens.Add(issued)
        ' Issued tokens stay valid for as long as this process runs, even though expires_in says
        ' 3600 seconds; SumUp's tokens stop working once that time has passed.
        Return New JObject(New JProperty("access_token", issued), New JProperty("token_type", "Bearer"), New JProperty("expires_in", 3600)).ToString()
    End Function

    ''' <summary>/v0.1/merchants/{merchant}/readers: list (GET), pair (POST), remove (DELETE /{id}), checkout (POST /{id}/checkout).</summary>
    Function Readers(request As HttpListenerRequest, body As String, api As Match, ByRef status As Integer) As String
        If Not tokens.Contains(If(request.Headers("Authorization"), "").Replace("Bearer ", "")) Then
            status = 401
            Return "{""error"":""unauthorized""}"
        End If
        If Not merchants.ContainsKey(api.Groups(1).Value) Then merchants(api.Groups(1).Value) = New List(Of JObject)
        Dim paired As List(Of JObject) = merchants(api.Groups(1).Value)
        If Not api.Groups(2).Success Then
            If request.HttpMethod = "GET" Then Return New JObject(New JProperty("items", New JArray(paired))).ToString()
            Dim pairing As JObject = JObject.Parse(body)
            ' Any non-empty pairing_code pairs a new reader here, unlike the SumUp API, which
            ' pairs only with the code that a reader shows.
            If request.HttpMethod <> "POST" OrElse String.IsNullOrEmpty(pairing.Value(Of String)("pairing_code")) Then Throw New ArgumentException("pairing_code missing")
            Dim reader As New JObject(New JProperty("id", "rdr_" & Guid.NewGuid().ToString("N")), New JProperty("name", pairing("name")), New JProperty("status", "paired"))
            paired.Add(reader)
            status = 201
            Return reader.ToString()
        End If
        Dim found As JObject = paired.FirstOrDefault(Function(r) r.Value(Of String)("id") = api.Groups(2).Value)
        If found Is Nothing Then
            status = 404
            Return "{""error"":""reader not found""}"
        End If
        If api.Groups(3).Success AndAlso request.HttpMethod = "POST" Then
            Dim checkout As JObject = JObject.Parse(body)
            Dim total As JToken = checkout("total_amount")
            If total("value") Is Nothing OrElse total("currency") Is Nothing OrElse checkout("return_url") Is Nothing Then Throw New ArgumentException("total_amount or return_url missing")
            status = 201
            ' The transaction id is made up and nothing is ever sent to return_url, whereas the
            ' SumUp API posts the checkout's result to that address.
            Return New JObject(New JProperty("data", New JObject(New JProperty("client_transaction_id", Guid.NewGuid().ToString())))).ToString()
        End If
        If Not api.Groups(3).Success AndAlso request.HttpMethod = "DELETE" Then
            paired.Remove(found)
            Return "{}"
        End If
        status = 405
        Return "{""error"":""method not allowed""}"
    End Function

    ''' <summary>Amount (with dot or comma) and currency, so that "5,50" and "5.5" name one payment.</summary>
    Function PaymentKey(query As Specialized.NameValueCollection) As String
        Return Decimal.Parse(query("amount").Replace(",", "."), CultureInfo.InvariantCulture).ToString("0.00", CultureInfo.InvariantCulture) & " " & query("currency")
    End Function
End Module
