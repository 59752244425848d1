' Query parameters with an optional Druh, left Nothing unless set.
Namespace Query
Public Class PevnyTextQuery
    Inherits PridaTra.MyQueryParams

    Public Property Druh As Integer?

End Class
End Namespace
