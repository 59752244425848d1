' Data model for a confirm request serialized by Json.NET; the Confirm property travels under the
' JSON key "confirm".
Imports Newtonsoft.json
''' <summary>
''' Confirm Request Model
''' </summary>
Public Class ConfirmPayment
    <JsonProperty("secureString")> Public Property SecureString As String
    <JsonProperty("transactionId")> Public Property TransactionId As String
    <JsonProperty("confirm")> Public Property Confirm As Boolean
End Class
