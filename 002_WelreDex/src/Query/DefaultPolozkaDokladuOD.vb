' Parameter holder built on PridaTra.MyDefaultParams around a required DokladES. Its nullable
' members stay Nothing until set, and the Overloads members hide inherited ones of the same
' signature.
Namespace Query
Public Class DefaultPolozkaDokladuOD
    Inherits PridaTra.MyDefaultParams


    Public Property DokladES As Long
    Public Overloads Property Ean As String
    Public Overloads Property Produkt As Integer?
    Public Overloads Property Sklad As Integer?
    Public Property KartaUmisteni As Integer?
    Public Overloads Property Mnozstvi As Decimal?

End Class
End Namespace
