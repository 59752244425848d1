' Query parameters taking Mena as a String. The nullable Jeden can be Nothing, True or False.
Namespace Query
Public Class KursMenyQuery
    Inherits PridaTra.MyQueryParams

    Public Overloads Property Mena As String
    Public Property MenaReq As Boolean
    Public Property Datum As Date?
    Public Property Jeden As Boolean?

End Class
End Namespace
