' Holds the protocol name, numeric version and terminal id read from a JSON reply.
Imports Newtonsoft.Json

Public Class Info

    <JsonProperty("protocol")>
    Public Property Protocol As String

    <JsonProperty("version")>
    Public Property Version As Integer

    <JsonProperty("terminalId")>
    Public Property TerminalId As String

End Class
