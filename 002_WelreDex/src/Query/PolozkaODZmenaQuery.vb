' Parameter object with a FieldName string alongside the values of one item. DokladES and
' CenaZahrnujeDPH are the only members that are value types and cannot be Nothing.
Namespace Query
Public Class PolozkaODZmenaQuery
    Inherits PridaTra.MyQueryParams


    Public Property FieldName As String
    Public Property DokladES As Long
    Public Property Sklad As Integer?
    Public Property Produkt As Integer?
    Public Property MernaJednotkaProduktu As Integer?
    Public Property Mnozstvi As Decimal?
    Public Property Vraceno As Decimal?
    Public Property Sarze As Integer?
    Public Property Umisteni As Integer?
    Public Property CenaBezDPH As Decimal?
    Public Property Rabat As Decimal?
    Public Property CenaZaJednotku As Decimal?
    ''' <summary>
    ''' Defaults to False, so unlike the nullable members it can never be left unset.
    ''' </summary>
    Public Property CenaZahrnujeDPH As Boolean
    Public Property VyseSazbyDPH As Integer?

    Public Property Ean As String
    Public Property IdPolozky As String

End Class
End Namespace
