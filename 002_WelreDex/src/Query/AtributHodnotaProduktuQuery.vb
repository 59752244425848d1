' Query parameters adding an integer Produkt and an optional Atribut.
Imports PridaTra

Namespace Query
Public Class AtributHodnotaProduktuQuery
    Inherits MyQueryParams

    Public Property Produkt As Integer
    Public Property Atribut As Integer?
End Class
End Namespace
