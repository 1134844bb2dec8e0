Imports System.Net
Imports System.IO
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports IntraSell_DLL

''' <summary>
'''   GET /merchants/{merchant_id}/readers
'''   Host: api.sumup.com
'''   Accept: Application/json
''' Das Passwort ist als API-key zu hinterlegen unter https://me.sumup.com/settings/api-keys
''' 
'''   "foreign-tx-id": custom string, passed by client in the checkout request. Used as the unique identification key of the given transaction. 
''' </summary>
Public Class SumupAPIClient
    ''' <summary>
    ''' Every method below calls Read on this instance when it runs, for the merchant id, API key
    ''' and related values, and keeps no copy of its own.
    ''' </summary>
    Dim settings As ClassSettings = New ClassSettings


    ''' <summary>
    ''' Registers a Solo reader by posting the stored pairing code to the readers endpoint, and
    ''' returns the raw response body on success or a string beginning with "Error: " on a
    ''' WebException.
    ''' </summary>
    Function PairSoloReader() As String
        Dim id As String = settings.Read(SumupSettings.SUMUP_MERCHANT_ID)
        Dim bearer As String = settings.Read(SumupSettings.SUMUP_API_SKEY)
        Dim pair_code As String = settings.Read(SumupSettings.SUMUP_SOLO_PAIR_CODE)
        Dim url As String

        url = String.Format("https://api.sumup.com/v0.1/merchants/{0}/readers",
                                           id)
        Dim call_result As String
        Dim request As WebRequest = WebRequest.Create(url)
        request.Method = "POST"
        ' The stored API key is sent as a bearer token, and the other methods of this class build
        ' the header the same way.
        request.Headers.Add(String.Format("Authorization: Bearer {0}", bearer))
        request.ContentType = "application/json"

        ' Method, headers and ContentType are set first because opening the request stream starts
        ' the request. This call and the write sit outside the Try, so a connection failure here
        ' reaches the caller as an exception, not as an "Error: " string.
        Dim postStream As Stream = request.GetRequestStream()
        Dim post As String = "{ ""pairing_code"": """ + pair_code + """, ""name"": ""TALSAVIK"" }"
        Dim byteArray As Byte() = System.Text.Encoding.UTF8.GetBytes(post)

        postStream.Write(byteArray, 0, byteArray.Length)

        postStream.Close()
        Try

            ' GetResponse also throws a WebException for a non-success HTTP status, so an API
            ' rejection lands in the Catch and its body is not read.
            Dim response As WebResponse = request.GetResponse()

            Dim stream As Stream = response.GetResponseStream()


            Dim readStream As StreamReader = New StreamReader(stream)
            call_result = readStream.ReadToEnd
            readStream.Close()
        Catch wex As WebException
            If wex.Status = WebExceptionStatus.Timeout Then
                call_result = "Error: The request has timed out"
            Else
                call_result = "Error: " & wex.Message
            End If
        End Try

        Return call_result
    End Function
    ''' <summary>
    '''GET /merchants/{merchant_id}/readers Daraus gewinnt man die reader-id, die für die checkout calls für Solo erforderlich ist!
    ''' </summary>
    ''' <returns></returns>
    Function GetSumupSoloReaderId() As String
        ' Lists the merchant's readers and returns the first reader's id through ExtractReaderId,
        ' or the error text. The id is returned but not written to settings, and a body that
        ' cannot be parsed raises its exception to the caller.
        Dim id As String = settings.Read(SumupSettings.SUMUP_MERCHANT_ID)
        Dim bearer As String = settings.Read(SumupSettings.SUMUP_API_SKEY)
        Dim url As String, call_result As String, responseText As String
        url = String.Format("https://api.sumup.com/v0.1/merchants/{0}/readers",
                                           id)
        Dim request As WebRequest = WebRequest.Create(url)
        request.Method = "GET"
        request.Headers.Add(String.Format("Authorization: Bearer {0}", bearer))
        request.ContentType = "application/json"

        Try

            Dim response As WebResponse = request.GetResponse()

            Dim stream As Stream = response.GetResponseStream()


            Dim readStream As StreamReader = New StreamReader(stream)
            responseText = readStream.ReadToEnd
            readStream.Close()
            call_result = ExtractReaderId(responseText)
        Catch wex As WebException
            If wex.Status = WebExceptionStatus.Timeout Then
                responseText = "Error: The request has timed out"
            Else
                responseText = "Error: " & wex.Message
            End If
            Return responseText
        End Try
        Return call_result
    End Function
    ''' <summary>
    '''GET /merchants/{merchant_id}/readers Daraus gewinnt man die reader-id, die für die checkout calls für Solo erforderlich ist!
    ''' </summary>
    ''' <returns></returns>
    Function ExtractReaderId(json As String) As String
        ' Takes the id of the first element of items, so {"items":[{"id":"a1"},{"id":"b2"}]} gives
        ' "a1". An empty array leaves First as Nothing, and a missing items key makes Item return
        ' Nothing, so either case throws.
        Dim obj As JObject
        Dim Reader_id As String

        ' DeserializeObject without a type yields a JObject for a JSON object, while a top-level
        ' array would fail the assignment.
        obj = JsonConvert.DeserializeObject(json)
        Reader_id = obj.Item("items").First.Item("id").ToString
        Return Reader_id
    End Function

    Function CheckoutWithSolo(amount As Decimal, currency As String) As String
        ' Starts a checkout for the given amount on the reader whose id is stored in settings, and
        ' returns the raw response body or an "Error: " string.
        WriteLog("CheckoutWithSolo Amount " & amount)
        Dim Mandant As String = settings.Read("SUMUP.MANDANT")
        Dim time As String = Format(Now(), "yyyyMMdd_HHmmss")
        ' Decimal.ToString follows the current culture, so a comma separator is changed to a dot,
        ' and 12,50 becomes 12.50.
        Dim amt = amount.ToString.Replace(",", ".")
        ' With mandant M1 and amount 12.50 the id is M1_12.50_ followed by the yyyyMMdd_HHmmss
        ' stamp. Two checkouts with the same mandant and amount in the same second get the same
        ' id.
        Dim ForeignTxId As String = Mandant + "_" + amt + "_" + time
        Dim id As String = settings.Read(SumupSettings.SUMUP_MERCHANT_ID)
        Dim bearer As String = settings.Read(SumupSettings.SUMUP_API_SKEY)
        Dim reader_id As String = settings.Read(SumupSettings.SUMUP_SOLO_READER_ID)
        Dim url As String = String.Format("https://api.sumup.com/v0.1/merchants/{0}/readers/{1}/checkout",
                                           id, reader_id)
        Dim post As String, byteArray() As Byte, call_result As String

        Dim returnUrl As String = "https://talsavik.example/sumup/ConfirmPayment.aspx?foreign-tx-id=" & ForeignTxId
        Dim request As WebRequest = WebRequest.Create(url)
        request.Method = "POST"
        request.Headers.Add(String.Format("Authorization: Bearer {0}", bearer))
        request.ContentType = "application/json"

        Dim postStream As Stream = request.GetRequestStream()

        ' minor_unit 2 means the value is in hundredths, so 12.50 becomes 1250. Convert.ToInt32
        ' rounds halves to even, so 0.125 gives 12.5 and then 12, and an amount beyond Int32 range
        ' throws OverflowException, which is not caught here.
        Dim amount_string As String = (System.Convert.ToInt32(amount * 100)).ToString   ' For EUR 100% of multiplier is 100, so 1 EUR = 100

        ' The callback URL will be hit when the transaction status changes to successful/failed/timeout.
        Dim request_body As XElement = <a>{"total_amount":{
             "value" : "{total_amount}",
             "currency" : "{currency}",
             "minor_unit" : 2
        },
        "return_url": "{returnUrl}"
        }</a>

        ' Braces in a VB XML literal are plain text because only <%= %> embeds code. Value
        ' therefore returns the JSON template, and the three Replace calls fill its placeholders,
        ' with the amount sent as a quoted string.
        post = request_body.Value.Replace("{total_amount}", amount_string) _
                                               .Replace("{currency}", currency) _
                                               .Replace("{returnUrl}", returnUrl)
        byteArray = System.Text.Encoding.UTF8.GetBytes(post)
        WriteLog("Url " & url)
        WriteLog("Payload " & post)

        postStream.Write(byteArray, 0, byteArray.Length)

        postStream.Close()
        Try

            Dim response As WebResponse = request.GetResponse()

            Dim stream As Stream = response.GetResponseStream()


            Dim readStream As StreamReader = New StreamReader(stream)
            call_result = readStream.ReadToEnd
            readStream.Close()
        Catch wex As WebException
            If wex.Status = WebExceptionStatus.Timeout Then
                call_result = "Error: The request has timed out"
            Else
                call_result = "Error: " & wex.Message
            End If
        End Try
        WriteLog("Result " & call_result)
        Return call_result
    End Function

    Friend Function DeleteSumupSoloReader() As String
        ' Removes the reader whose id is stored in settings, returns the response body or an
        ' "Error: " string, and leaves the stored id in place.
        WriteLog("DeleteSumupSoloReader")
        Dim id As String = settings.Read(SumupSettings.SUMUP_MERCHANT_ID)
        Dim bearer As String = settings.Read(SumupSettings.SUMUP_API_SKEY)
        Dim solo_id As String = settings.Read(SumupSettings.SUMUP_SOLO_READER_ID)
        Dim url As String
        Dim call_result As String

        url = String.Format("https://api.sumup.com/v0.1/merchants/{0}/readers/{1}",
                                           id, solo_id)

        Dim request As WebRequest = WebRequest.Create(url)
        request.Method = "DELETE"
        request.Headers.Add(String.Format("Authorization: Bearer {0}", bearer))
        request.ContentType = "application/json"

        Try

            Dim response As WebResponse = request.GetResponse()
            Dim stream As Stream = response.GetResponseStream()


            Dim readStream As StreamReader = New StreamReader(stream)
            call_result = readStream.ReadToEnd
            readStream.Close()
        Catch wex As WebException
            If wex.Status = WebExceptionStatus.Timeout Then
                call_result = "Error: The request has timed out"
            Else
                call_result = "Error: " & wex.Message
            End If
        End Try
        WriteLog("Result " & call_result)
        Return call_result
    End Function
End Class
