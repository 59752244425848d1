' Query parameters whose Produkt, Sklad and Zakazka are optional and stay Nothing unless set.
Namespace Query
Public Class KartaUmisteniQuery
    Inherits PridaTra.MyQueryParams

    Public Property Produkt As Integer?
    Public Property Sklad As Integer?
    Public Property Zakazka As Integer?

End Class
End Namespace
