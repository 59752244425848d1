' Query parameters extending MyQueryParams with a required Long Doklad.
Imports PridaTra

Namespace Query
Public Class DodatecneNakladyDokladuQuery
    Inherits MyQueryParams

    Public Property Doklad As Long
End Class
End Namespace
