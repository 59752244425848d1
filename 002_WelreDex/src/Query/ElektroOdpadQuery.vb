' Query parameters adding a ProductSearch string that hides any inherited member of the same
' signature.
Namespace Query
Public Class ElektroOdpadQuery
    Inherits PridaTra.MyQueryParams

    Public Overloads Property ProductSearch As String
End Class
End Namespace
