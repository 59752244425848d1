' Query parameters with a required Produkt and an optional Datum.
Imports PridaTra

Namespace Query
Public Class CenyProduktu
    Inherits MyQueryParams

    Public Property Produkt As Integer
    Public Property Datum As Date?
End Class
End Namespace
