Imports Newtonsoft.json
''' <summary>
''' Cancel Request Model
''' </summary>
Public Class Cancel
    <JsonProperty("transactionId")> Public Property TransactionId As String
    ''' <summary>
    ''' Every request model sends this secureString alongside its other fields.
    ''' </summary>
    <JsonProperty("secureString")> Public Property SecureString As String
End Class
