Public Class StartPayment
    Property amount As Decimal
    Property app_id As String
    Property affiliate_id As String
End Class
