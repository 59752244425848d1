' Query parameters in which Doklad may stay Nothing, while Cancel defaults to False.
Namespace Query
Public Class KaretniTransakceQuery
    Inherits PridaTra.MyQueryParams

    Public Property Doklad As Long?
    Public Property Cancel As Boolean

End Class
End Namespace
