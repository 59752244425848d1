''' <summary>
''' Query parameters for user reports with an optional blob type filter.
''' </summary>
Public Class UserReports
    Inherits MyQueryParams
    Public Sub New()
    End Sub
    Public Property BlobType As Short?

End Class
