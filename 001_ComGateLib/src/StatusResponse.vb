Imports Newtonsoft.json
''' <summary>
''' Status Response Model
''' </summary>
Public Class StatusResponse
    <JsonProperty("transactionId")> Public Property TransactionId As String
    ''' <summary>
    ''' Status is free text, and no fixed set of values is enforced.
    ''' </summary>
    <JsonProperty("status")> Public Property Status As String
End Class
