' Query parameters with an optional Produkt and MJ, both left Nothing unless set.
Namespace Query
Public Class MernaJednotkaProduktuQuery
    Inherits PridaTra.MyQueryParams

    Public Overloads Property Produkt As Integer?
    Public Property MJ As Integer?

End Class
End Namespace
