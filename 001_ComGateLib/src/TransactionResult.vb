Imports Newtonsoft.json
''' <summary>
''' Transaction Result Request Model
''' </summary>
Public Class TransactionResult
    ''' <summary>
    ''' Shares its two fields with Status and Cancel, with keys taken from the attributes.
    ''' </summary>
    <JsonProperty("transactionId")> Public Property TransactionId As String
    <JsonProperty("secureString")> Public Property SecureString As String
End Class
