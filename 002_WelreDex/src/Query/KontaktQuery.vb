' Query parameters with an optional Long Adresa and an AdresaReq flag defaulting to False. Nazev
' hides any inherited member of the same signature.
Namespace Query
Public Class KontaktQuery
    Inherits PridaTra.MyQueryParams

    Public Property Adresa As Long?
    Public Property AdresaReq As Boolean
    Public Overloads Property Nazev As String

End Class
End Namespace
