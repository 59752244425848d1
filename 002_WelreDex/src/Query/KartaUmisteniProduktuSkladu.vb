' Query parameters with a required Integer Produkt and Sklad, each defaulting to 0. Every other
' member is nullable or a String and stays Nothing unless set.
Namespace Query
Public Class KartaUmisteniProduktuSkladu
    Inherits PridaTra.MyQueryParams

    Public Property Produkt As Integer
    Public Property Sklad As Integer
    Public Property Mnozstvi As Decimal?
    Public Property Vraceno As Decimal?
    Public Property Sarze As Integer?
    Public Property Umisteni As Integer?
    Public Property Zakazka As Integer?
    Public Property MernaJednotkaProduktu As Integer?

    ''' <summary>
    ''' Doklad is a nullable Long and IdPolozky a String, so a caller can fill in neither, one or
    ''' both of them.
    ''' </summary>
    Public Property Doklad As Long?
    Public Property IdPolozky As String

End Class
End Namespace
