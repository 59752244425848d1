' Holds a terminal status reply and derives a local Date from its millisecond timestamp.
Imports Newtonsoft.json
''' <summary>
''' Terminal Response Model
''' </summary>
Public Class TerminalResponse
    <JsonProperty("terminalId")> Public Property TerminalId As String
    <JsonProperty("dateTime")> Public Property DateTime As Long
    Public ReadOnly Property TerminalDate As Date
        Get
            ' Treated as milliseconds; times 10,000 gives ticks, so 1,500 becomes 15,000,000.
            Dim ticks As Long = DateTime * 10000
            Dim epoch As New DateTime(1970, 1, 1, 0, 0, 0, 0, DateTimeKind.Utc)
            ' Counted from the UTC epoch, then shifted to local time.
            Return epoch.AddTicks(ticks).ToLocalTime
        End Get
    End Property
    <JsonProperty("isOnline")> Public Property IsOnline As Integer
    <JsonProperty("onlineStatus")> Public Property OnlineStatus As String
End Class
