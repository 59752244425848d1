' Query parameters adding an optional Short Typ to MyQueryParams.
Imports PridaTra

Namespace Query
Public Class AtributQuery
    Inherits MyQueryParams

    Public Property Typ As Short?
End Class
End Namespace
