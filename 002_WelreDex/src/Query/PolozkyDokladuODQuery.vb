' Query parameters with a required Long DokladES and a NotTransfered flag defaulting to False.
Namespace Query
Public Class PolozkyDokladuODQuery
    Inherits PridaTra.MyQueryParams

    Public Property DokladES As Long
    Public Property NotTransfered As Boolean

End Class
End Namespace
