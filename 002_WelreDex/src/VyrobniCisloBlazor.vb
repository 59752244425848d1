' Links a serial number SN to a warehouse and a product, with optional POD and quantity values and
' display names. Summary simply returns Id.
Imports PridaTra

Public Class VyrobniCisloBlazor : Inherits ApiDataBase


    Public Overrides Property Id As String
    Public Property SN As String
    Public Property Sklad As Integer
    Public Property Produkt As Integer
    Public Property POD As Long?
    Public Property Mnozstvi As Integer?
    Public Property SkladOznaceni As String
    Public Property NazevKod As String

    Public Overrides Property Summary As String
        Get
            Return Id
        End Get
        Set(value As String)
        End Set
    End Property

    Public Overrides Property RowVersion As String
End Class
