''' <summary>
''' Worker query with task id 1006 that carries PodaniId, PodaniName, an Akce code and a
''' NovyStavPodani code.
''' </summary>
Public Class DotazNaPodaniQuery
    Inherits MyUniversalWorkerQuery

    Public Sub New()
        WorkerTaskId = 1006
    End Sub

    Public Property PodaniId As Integer

    Public Property PodaniName As String

    Public Property Akce As Integer

    Public Property NovyStavPodani As Integer
End Class
