' Data class that links a Produkt to a MernaJednotka with a Mnozstvi. Both keys are required and
' hidden for export, while their display names are exported. Its ILogItem side files entries under
' the Produkt value with the entity name "Produkt" and a message naming the unit.
Imports System.ComponentModel.DataAnnotations
Imports PridaTra

Public Class MernaJednotkaProduktuBlazor
    Inherits ApiDataBase
    Implements ILogItem

    Public Overrides Property Id As String
    ''' <summary>
    ''' ToExport SerialNumber numbers the exported properties 1 to 6 in an order that differs from
    ''' declaration order: ProduktKod, ProduktNazev, MernaJednotkaNazev, Mnozstvi,
    ''' BaseMernaJednotkaNazev, Blokovat. Required on this Decimal always passes.
    ''' </summary>
    <Required> <ToExport(SerialNumber:=4)>
    Public Property Mnozstvi As Decimal
    <ToExport(SerialNumber:=6)>
    Public Property Blokovat As Boolean
    <Required> <ToExport(Hide:=True)>
    Public Property Produkt As String
    <Required> <ToExport(Hide:=True)>
    Public Property MernaJednotka As String
    <ToExport(Hide:=True)>
    Public Property ProduktNazevKod As String
    <ToExport(SerialNumber:=1)>
    Public Property ProduktKod As String
    <ToExport(SerialNumber:=2)>
    Public Property ProduktNazev As String
    <ToExport(SerialNumber:=3)>
    Public Property MernaJednotkaNazev As String
    <ToExport(SerialNumber:=5)>
    Public Property BaseMernaJednotkaNazev As String

    Public Overrides Property Summary As String
        Get
            Return Me.MernaJednotkaNazev
        End Get
        Set(value As String)

        End Set
    End Property
    Public Overrides Property RowVersion As String

    Public Property EntityId As String Implements ILogItem.EntityId
        Get
            Return Me.Produkt
        End Get
        Set(value As String)

        End Set
    End Property

    Public Property EntityName As String Implements ILogItem.EntityName
        Get
            Return "Produkt"
        End Get
        Set(value As String)

        End Set
    End Property

    Public Property LogMessage As String Implements ILogItem.LogMessage
        Get
            Return "measure unit: " & Me.MernaJednotkaNazev
        End Get
        Set(value As String)

        End Set
    End Property

    Public Shadows Property IsDependent As Boolean Implements ILogItem.IsDependent
        Get
            Return True
        End Get
        Set(value As Boolean)

        End Set
    End Property

End Class
