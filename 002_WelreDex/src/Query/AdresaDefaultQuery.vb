' Parameter object extending MyDefaultParams with ICO, an optional Slozka, and DoplnitUcty.
Imports PridaTra

Namespace Query
Public Class AdresaDefaultQuery
    Inherits MyDefaultParams

    Public Property ICO As String
    Public Property Slozka As Integer?
    Public Property DoplnitUcty As Boolean
End Class
End Namespace
