' Holds a transaction id and its confirmation flag read from JSON.
Imports Newtonsoft.Json

Public Class ConfirmResponse

    <JsonProperty("transactionId")>
    Public Property TransactionId As String

    <JsonProperty("isConfirmed")>
    Public Property IsConfirmed As Boolean

End Class
