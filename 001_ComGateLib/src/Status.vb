Imports Newtonsoft.json
''' <summary>
''' Status Request Model
''' </summary>
Public Class Status
    ''' <summary>
    ''' Same two fields as Cancel and TransactionResult, and only the class name differs.
    ''' </summary>
    <JsonProperty("transactionId")> Public Property TransactionId As String
    <JsonProperty("secureString")> Public Property SecureString As String
End Class
