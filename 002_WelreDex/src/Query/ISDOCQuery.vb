' Query parameters whose four members are all nullable, so any of them may stay Nothing.
Namespace Query
Public Class ISDOCQuery
    Inherits PridaTra.MyQueryParams

    Public Property Slozka As Integer?
    Public Property Sklad As Integer?
    Public Property VlozitProdukty As Integer?
    Public Property Doklad As Long?

End Class
End Namespace
