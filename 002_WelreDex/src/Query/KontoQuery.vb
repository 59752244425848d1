' Query parameters with an optional Integer Mena that hides any inherited member of the same
' signature.
Namespace Query
Public Class KontoQuery
    Inherits PridaTra.MyQueryParams

    Public Overloads Property Mena As Integer?

End Class
End Namespace
