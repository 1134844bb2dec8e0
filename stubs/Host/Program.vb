' Stand-in for the host (point-of-sale) program that loads the plug-in: it opens FormSumup and a
' checkout window with the payment button of every provider that the plug-in registered.
Imports System.Net
Imports IntraSell_DLL
Imports Sumup

''' <summary>Sends a request for another address to target, keeping its path and query.</summary>
Public Class LocalRedirect
    Implements IWebRequestCreate
    Private ReadOnly target As String

    Public Sub New(target As String)
        Me.target = target
    End Sub

    Public Function Create(uri As Uri) As WebRequest Implements IWebRequestCreate.Create
        Return WebRequest.Create(target & uri.PathAndQuery)
    End Function
End Class

Public Module Program
    ''' <summary>The SumUp REST API cannot be reached here: its requests go to the stand-in on this machine.</summary>
    Public Sub RedirectSumupApi()
        WebRequest.RegisterPrefix("https://api.sumup.com/", New LocalRedirect("http://localhost:62128"))
    End Sub

    Public Sub Main()
        RedirectSumupApi()
        Dim settingsWindow As New FormSumup()
        settingsWindow.Show()
        Application.Run(BuildCheckout())
    End Sub

    ''' <summary>The host's checkout: amount box, "Betrag übernehmen" (SetAmount), the registered
    ''' providers' payment buttons and the outcome of the last purchase.</summary>
    Public Function BuildCheckout() As Form
        Dim checkout As New Form With {.Text = "Kassa", .Width = 340, .Height = 260,
                                   .StartPosition = FormStartPosition.Manual, .Left = 680}
        Dim amountBox As New TextBox With {.Name = "TextBoxAmount", .Text = "5,50", .Dock = DockStyle.Top}
        Dim setAmount As New Button With {.Name = "ButtonSetAmount", .Text = "Betrag übernehmen", .Dock = DockStyle.Top}
        Dim outcome As New Label With {.Name = "LabelOutcome", .Dock = DockStyle.Bottom, .Height = 40}
        Dim buttons As New FlowLayoutPanel With {.Dock = DockStyle.Fill}
        checkout.Controls.AddRange({buttons, setAmount, amountBox, outcome})
        checkout.AcceptButton = setAmount

        For Each provider As InterfacePaymentProvider In PaymentProviderRegistry.Providers
            buttons.Controls.Add(provider.GetPaymentButton())
            AddHandler provider.PurchaseOK, Sub(amount As Decimal) outcome.Text = "Bezahlt: " & amount & " EUR"
            AddHandler provider.PurchaseFailed, Sub(message As String) outcome.Text = "Fehlgeschlagen: " & message
            AddHandler provider.PurchaseTimeout, Sub() outcome.Text = "Timeout"
        Next

        AddHandler setAmount.Click, Sub()
                                        Dim amount As Decimal
                                        If Not Decimal.TryParse(amountBox.Text, amount) Then
                                            outcome.Text = "Ungültiger Betrag"
                                            Return
                                        End If
                                        For Each provider As InterfacePaymentProvider In PaymentProviderRegistry.Providers
                                            provider.SetAmount(amount, "EUR")
                                        Next
                                        outcome.Text = "Betrag " & amount & " EUR übernommen"
                                    End Sub
        Return checkout
    End Function
End Module
