' Default parameters extending MyDefaultParams with the Boolean VytvoritCenikNeex.
Imports PridaTra

Namespace Query
Public Class CenaDefaultQuery
    Inherits MyDefaultParams

    Public Property VytvoritCenikNeex As Boolean
End Class
End Namespace
