''' <summary>
''' Holds a payment amount together with app and affiliate identifiers as plain properties.
''' </summary>
Public Class StartPayment
    Public Property amount As Decimal
    Public Property app_id As String
    Public Property affiliate_id As String
End Class
