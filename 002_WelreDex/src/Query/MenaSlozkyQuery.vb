' Query parameters with a required Integer Slozka, which defaults to 0 when unset.
Namespace Query
Public Class MenaSlozkyQuery
    Inherits PridaTra.MyQueryParams

    Public Property Slozka As Integer

End Class
End Namespace
