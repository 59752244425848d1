Imports Newtonsoft.json
''' <summary>
''' Response From Cancel and Reverse
''' </summary>
Public Class TransactionResponse
    <JsonProperty("transactionId")> Public Property TransactionId As String
    ''' <summary>
    ''' A reply that omits isStarted reads as False, the same as an explicit false.
    ''' </summary>
    <JsonProperty("isStarted")> Public Property IsStarted As Boolean
    <JsonProperty("status")> Public Property Status As String
End Class
