' Holds the single message field read from a JSON reply.
Imports Newtonsoft.Json

Public Class CancelResponse

    <JsonProperty("message")>
    Public Property Message As String

End Class
