' Query parameters pairing a required Long DokladES with an EAN string.
Namespace Query
Public Class PolozkaODEANQuery
    Inherits PridaTra.MyQueryParams

    Public Property DokladES As Long
    Public Property EAN As String

End Class
End Namespace
