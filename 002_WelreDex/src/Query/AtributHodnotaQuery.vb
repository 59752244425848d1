' Query parameters extending MyQueryParams with a single integer Atribut.
Imports PridaTra

Namespace Query
Public Class AtributHodnotaQuery
    Inherits MyQueryParams

    Public Property Atribut As Integer
End Class
End Namespace
