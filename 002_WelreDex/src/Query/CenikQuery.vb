' Query parameters adding an optional integer Mena to MyQueryParams.
Imports PridaTra

Namespace Query
Public Class CenikQuery
    Inherits MyQueryParams

    Public Property Mena As Integer?
End Class
End Namespace
