' Parameters built on PridaTra.MySQLParams rather than MyQueryParams, with UserId, Produkt and
' Sklad required as Integers that default to 0.
Namespace Query
Public Class PohybSkladuQuery
    Inherits PridaTra.MySQLParams

    Public Property UserId As Integer
    Public Overloads Property Produkt As Integer
    Public Overloads Property Sklad As Integer
    ''' <summary>
    ''' The date bounds and the remaining filters are nullable, so each can be left Nothing.
    ''' </summary>
    Public Property OdData As Date?
    Public Property DoData As Date?
    Public Property Umisteni As Integer?
    Public Property Sarze As Integer?
    Public Property Filter As Integer?
    Public Property MUType As Integer?

End Class
End Namespace
