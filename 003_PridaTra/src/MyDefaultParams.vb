''' <summary>
''' Query parameters flagged as the default query by setting IsDefaultQuery in the constructor.
''' </summary>
Public Class MyDefaultParams
    Inherits MyQueryParams
    Public Sub New()
        IsDefaultQuery = True
    End Sub
End Class
