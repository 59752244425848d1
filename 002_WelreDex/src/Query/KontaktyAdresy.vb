' Query parameters with a required Long Adresa, which defaults to 0 when unset.
Namespace Query
Public Class KontaktyAdresy
    Inherits PridaTra.MyQueryParams

    Public Property Adresa As Long

End Class
End Namespace
