' Query parameters extending MyQueryParams with a Long Adresa value.
Imports PridaTra

Namespace Query
Public Class BankovniUcetAdresy
    Inherits MyQueryParams

    Public Property Adresa As Long
End Class
End Namespace
