' Models the JSON body of a reverse request: a secure string plus a nested request carrying a new
' transaction id and the id of the original transaction.
Imports Newtonsoft.json
''' <summary>
''' Reverse Request Model
''' </summary>
Public Class Reverse
    <JsonProperty("secureString")> Public Property SecureString As String
    <JsonProperty("request")> Public Property Request As RequestData
    Public Class RequestData
        <JsonProperty("transactionId")> Public Property TransactionId As String
        <JsonProperty("originalTransactionId")> Public Property OriginalTransactionId As String
        <JsonProperty("daughterCompanyId")> Public Property DaughterCompanyId As String
    End Class
End Class
