' Data model for a confirm request; Json.NET writes the Boolean ct under the JSON key "confirm".
Imports Newtonsoft.json
''' <summary>
''' Confirm Request Model
''' </summary>
Public Class Confirm
    <JsonProperty("secureString")> Public Property SecureString As String
    <JsonProperty("transactionId")> Public Property TransactionId As String
    <JsonProperty("confirm")> Public Property ct As Boolean
End Class
