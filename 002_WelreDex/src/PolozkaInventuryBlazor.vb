Imports System.ComponentModel.DataAnnotations
Imports PridaTra

''' <summary>
''' Součast inventury
''' </summary>
Public Class PolozkaInventuryBlazor
    Inherits ApiDataBase
    Implements ILogItem

    'Id
    Public Overrides Property Id As String

    ''' <summary>
    ''' A Decimal always has a value, so Required accepts a count of 0.
    ''' </summary>
    <Required>
    <ToExport(SerialNumber:=5)>
    Public Property Mnozstvi As Decimal
    '”Skutečnost: aktuální množství v položce inventury“
    <ToExport(SerialNumber:=12)>
    Public Property Poznamka As String
    ''' <summary>
    ''' References are hidden from export; readable columns such as ProduktKod, SarzeNazev and
    ''' UmisteniNazev are exported instead.
    ''' </summary>
    <ToExport(Hide:=True)>
    <Required>
    Public Property Doklad As String
    'Odkaz na doklad inventury
    <Required>
    <ToExport(Hide:=True)>
    Public Property Produkt As String
    '»Odkaz na produkt
    <Required>
    <ToExport(Hide:=True)>
    Public Property MernaJednotka As String
    '»Měrná jednotka produktu (pokud je PLU, pak vychází z PLU)
    <ToExport(Hide:=True)>
    Public Property Sarze As String
    '»Odkaz na šarži
    <ToExport(Hide:=True)>
    Public Property Umisteni As String
    '»Odkaz na umístění
    <ToExport(Hide:=True)>
    Public Property Ean As String
    '    »Odkaz na ean kód (pokud je PLU, pak vychází z PLU)
    Public Property Potvrzeno As Short?
    '&    Příznak, že je položka potvrzená na odesílání na ISDOC
    'Nové
    <ToExport(SerialNumber:=1)>
    Public Property CisloDokladu As Integer
    <ToExport(SerialNumber:=2)>
    Public Property SkladNazev As String
    <ToExport(SerialNumber:=3)>
    Public Property ProduktKod As String
    <ToExport(SerialNumber:=4)>
    Public Property ProduktNazev As String
    <ToExport(SerialNumber:=6)>
    Public Property MernaJednotkaNazev As String
    <ToExport(SerialNumber:=8)>
    Public Property SarzeNazev As String
    <ToExport(SerialNumber:=10)>
    Public Property Expirace As DateTime?
    <ToExport(SerialNumber:=11)>
    Public Property UmisteniNazev As String

    Public Overrides Property Summary As String
        Get
            ' Rebuilt on every read and assigned values are dropped; ProduktKod "A1" with
            ' CisloDokladu 42 gives "A1 (42)".
            Return ProduktKod & " (" & CisloDokladu & ")"
        End Get
        Set(ByVal value As String)

        End Set
    End Property

    Public Overrides Property RowVersion As String

    Public Overloads Property EntityId As String Implements ILogItem.EntityId
        Get
            ' Log entries point at the inventory document, not at this line, so Id is not used
            ' here.
            Return Doklad
        End Get
        Set(ByVal value As String)
            'Ignore
        End Set
    End Property

    Public Overloads Property EntityName As String Implements ILogItem.EntityName
        Get
            ' Fixed name matching the document that EntityId refers to; assignments are ignored.
            Return "DokladES"
        End Get
        Set(ByVal value As String)
            'Ignore
        End Set
    End Property

    Public Overloads Property LogMessage As String Implements ILogItem.LogMessage
        Get
            Return "product: " & ProduktKod
        End Get
        Set(ByVal value As String)
            'Ignore
        End Set
    End Property

    Public Overloads Property IsDependent As Boolean Implements ILogItem.IsDependent
        Get
            ' Always dependent; the setter discards the value.
            Return True
        End Get
        Set(ByVal value As Boolean)
            'Ignore
        End Set
    End Property


End Class
