' Query parameters adding an optional Long Doklad to MyQueryParams.
Imports PridaTra

Namespace Query
Public Class DokladAktQuery
    Inherits MyQueryParams

    Public Property Doklad As Long?
End Class
End Namespace
