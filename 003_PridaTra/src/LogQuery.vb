''' <summary>
''' Log query parameters that filter by entity name and id, an optional PodaniId, an optional time
''' range and an integer filter.
''' </summary>
Public Class LogQuery
    Inherits MyQueryParams
    Public Sub New()

    End Sub
    Public Property EntityName As String
    Public Property EntityId As String
    Public Property PodaniId As Integer?
    Public Property FromDate As DateTimeOffset?
    Public Property ToDate As DateTimeOffset?
    Public Property Filter As Integer
End Class
