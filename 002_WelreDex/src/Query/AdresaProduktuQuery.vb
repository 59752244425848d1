' Query parameters extending MyQueryParams with a required integer Produkt.
Imports PridaTra

Namespace Query
Public Class AdresaProduktuQuery
    Inherits MyQueryParams

    Public Property Produkt As Integer
End Class
End Namespace
