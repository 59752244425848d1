''' <summary>
''' Message record addressed by user and client ids, typed by a MessageType string.
''' </summary>
Public Class WorkerMessage
    Public Property UserId As String
    Public Property ClientId As String
    Public Property MessageType As String
    Public Property Message As String
End Class
