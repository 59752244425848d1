''' <summary>
''' Worker query with task id 1004 that carries an optional date range, a DataInstituceId and a
''' depth value.
''' </summary>
Public Class DZDPNQuery
    Inherits MyUniversalWorkerQuery

    Public Sub New()
        WorkerTaskId = 1004
    End Sub

    Public Property OdData As Date?
    Public Property DoData As Date?
    Public Property DataInstituceId As Integer?
    Public Property Depth As Integer

End Class
