''' <summary>
''' Import parameters under worker task id 1013, with entity name, summary, and update and error
''' action codes.
''' </summary>
Public Class ImportQuery
    Inherits MyQueryParams
    Public Sub New()
        WorkerTaskId = 1013
    End Sub
    Public Property BlazorEntityName As String
    Public Property Summary As String
    Public Property UpdateAction As Integer
    Public Property ErrorAction As Integer
End Class
