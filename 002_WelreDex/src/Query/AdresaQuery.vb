' Query parameters adding an optional Long Adresar and an integer Filtr.
Imports PridaTra

Namespace Query
Public Class AdresaQuery
    Inherits MyQueryParams

    Public Property Adresar As Long?
    Public Property Filtr As Integer
End Class
End Namespace
