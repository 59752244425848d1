' Query parameters with an optional Skupina, left Nothing unless set.
Namespace Query
Public Class ProduktImportQuery
    Inherits PridaTra.MyQueryParams

    Public Property Skupina As Integer?

End Class
End Namespace
