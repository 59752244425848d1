' SQL parameters built on MySQLParams, carrying Uzivatel, Doklad and Polozka.
Imports PridaTra

Namespace Query
Public Class DocumentBindingQuery
    Inherits MySQLParams

    Public Property Uzivatel As Integer
    Public Property Doklad As Long
    Public Property Polozka As Long
End Class
End Namespace
