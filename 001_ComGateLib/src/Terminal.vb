Imports Newtonsoft.json
''' <summary>
''' Terminal Request Model
''' </summary>
Public Class Terminal
    <JsonProperty("secureString")> Public Property SecureString As String
    ''' <summary>
    ''' A plain flag that serializes as false unless it is set.
    ''' </summary>
    <JsonProperty("checkOnline")> Public Property CheckOnline As Boolean
End Class
