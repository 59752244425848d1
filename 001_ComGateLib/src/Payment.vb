' Builds the JSON body of a payment request: a secure string alongside a nested RequestData
' object, which Json.NET writes as a sub-object under the key "request".
Imports Newtonsoft.json
''' <summary>
''' Payment Request Model
''' </summary>
Public Class Payment
    <JsonProperty("secureString")> Public Property SecureString As String
    <JsonProperty("request")> Public Property Request As RequestData
    Public Class RequestData
        <JsonProperty("transactionId")> Public Property TransactionId As String
        ''' <summary>
        ''' Amount is an Integer, so it carries whole numbers only.
        ''' </summary>
        <JsonProperty("amount")> Public Property Amount As Integer
        <JsonProperty("currencyCode")> Public Property CurrencyCode As Integer
        <JsonProperty("invoiceNumber")> Public Property InvoiceNumber As String
        <JsonProperty("daughterCompanyId")> Public Property DaughterCompanyId As String
    End Class
End Class
