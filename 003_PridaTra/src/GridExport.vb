''' <summary>
''' Export parameters naming the entity and whether the export runs on the API.
''' </summary>
Public Class GridExport
    Inherits MyQueryParams
    Public Sub New()
    End Sub
    Public Property BlazorEntityName As String
    Public Property ExportRunOnApi As Boolean
End Class
