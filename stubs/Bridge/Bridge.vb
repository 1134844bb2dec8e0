' Stand-in for the payment bridge that the Sumup provider polls (test mode: http://localhost:62128/callback.aspx).
' It keeps its state from the calls it gets: which clients logged in (LoginSumup) and what the phone
' app reported for each amount and currency (ConfirmPayment.aspx).
Module Bridge
    ReadOnly loggedIn As New HashSet(Of String)
    ReadOnly payments As New Dictionary(Of String, String)

    Sub Main()
        Dim listener As New HttpListener()
        listener.Prefixes.Add("http://localhost:62128/")
        listener.Start()
        Console.WriteLine("Bridge stand-in listening on http://localhost:62128/")
        Do
            Dim context As HttpListenerContext = listener.GetContext()
            Dim status As Integer = 200
            Dim answer As String
            Try
                answer = Handle(context.Request, status)
            Catch ex As Exception
                status = 400
                answer = "Error: " & ex.Message
            End Try
            Console.WriteLine($"{context.Request.HttpMethod} {context.Request.Url.PathAndQuery} -> {status} {answer}")
            Dim bytes As Byte() = Text.Encoding.UTF8.GetBytes(answer)
            context.Response.StatusCode = status
            context.Response.OutputStream.Write(bytes, 0, bytes.Length)
            context.Response.Close()
        Loop
    End Sub

    Function Handle(request As HttpListenerRequest, ByRef status As Integer) As String
        Dim query = request.QueryString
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

    ''' <summary>Amount (with dot or comma) and currency, so that "5,50" and "5.5" name one payment.</summary>
    Function PaymentKey(query As Specialized.NameValueCollection) As String
        Return Decimal.Parse(query("amount").Replace(",", "."), CultureInfo.InvariantCulture).ToString("0.00", CultureInfo.InvariantCulture) & " " & query("currency")
    End Function
End Module
