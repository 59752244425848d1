' Query parameters with an optional Slozka and KursKDatu, both hiding inherited members of the
' same signature.
Namespace Query
Public Class MenaQuery
    Inherits PridaTra.MyQueryParams

    Public Overloads Property Slozka As Integer?
    Public Overloads Property KursKDatu As Date?

End Class
End Namespace
