''' <summary>
''' Query parameters that carry one integer request value for blob retrieval.
''' </summary>
Public Class BlobFromRequest
    Inherits MyQueryParams
    Public Sub New()

    End Sub
    Public Property Request As Integer
End Class
