' Query parameters with a required Produkt that defaults to 0 and hides any inherited member of
' the same signature.
Namespace Query
Public Class ProduktMernaJednotka
    Inherits PridaTra.MyQueryParams

    Public Overloads Property Produkt As Integer

End Class
End Namespace
