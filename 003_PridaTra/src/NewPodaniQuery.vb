''' <summary>
''' Worker query with task id 1011 that carries an email, several string fields including the entity
''' name to refresh, and an optional date.
''' </summary>
Public Class NewPodaniQuery
    Inherits MyUniversalWorkerQuery
    Public Sub New()
        WorkerTaskId = 1011
    End Sub
    Public Property EnumId As String
    Public Property Email As String
    Public Property Testovaci As String
    Public Property Poznamka As String
    Public Property EntityToRefresh As String
    Public Property EntityName As String
    Public Property Datum As Date?

End Class
