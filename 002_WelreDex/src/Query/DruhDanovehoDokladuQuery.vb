' Adds no members; every parameter comes from the inherited MyQueryParams.
Imports System.ComponentModel.DataAnnotations
Imports PridaTra

Namespace Query
    Public Class DruhDanovehoDokladuQuery
        Inherits MyQueryParams
    End Class
End Namespace
