' Query parameters with a required Cenik and an optional SkupinaProduktu and Datum.
Imports PridaTra

Namespace Query
Public Class CenyCeniku
    Inherits MyQueryParams

    Public Property Cenik As Integer
    Public Property SkupinaProduktu As Integer?
    Public Property Datum As Date?
End Class
End Namespace
