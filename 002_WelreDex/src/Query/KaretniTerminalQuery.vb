' Query parameters with an optional Typ that hides any inherited property of the same signature.
Namespace Query
Public Class KaretniTerminalQuery
    Inherits PridaTra.MyQueryParams

    Public Overloads Property Typ As Integer?

End Class
End Namespace
