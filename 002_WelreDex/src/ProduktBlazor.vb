' Product record that carries its own values plus many code fields, each with a matching Nazev
' property beside it. Required attributes from DataAnnotations mark values that validation must
' find filled in. ToExport attributes either give a property a SerialNumber or hide it, and the
' hidden ones are mostly the code fields. Summary and the ILogItem members work out their values
' from the record itself, and their setters throw away whatever is assigned.
Imports System.ComponentModel.DataAnnotations
Imports PridaTra

Public Class ProduktBlazor
	Inherits PridaTra.ApiDataBase
	Implements ILogItem
    Public Overrides Property Id As String

    ''' <summary>
    ''' SerialNumber values in this class run from 1 to 16 with no duplicates; 16 sits further down
    ''' on MnozstviProSpotrebniDan, and 4 to 15 sit on the Nazev properties.
    ''' </summary>
    <ToExport(SerialNumber:=1)>
    <Required>
    Public Property Oznaceni As String

    <ToExport(SerialNumber:=2)>
    <Required>
    Public Property Nazev As String

    <ToExport(SerialNumber:=3)>
    Public Property NazevKratky As String

    ''' <summary>
    ''' These properties have no ToExport attribute; the nullable ones stay Nothing until set
    ''' instead of falling back to zero or False.
    ''' </summary>
    Public Property Kategorie As String
    Public Property PocetNaPaletu As Decimal?
    Public Property Popis As String
    Public Property RazeniCeniku As Int16?
    Public Property SKP As String
    Public Property Zaruka As Integer?
    Public Property Odepsat As Boolean
    Public Property SledovatSarze As Boolean?
    Public Property SledovatVyrobniCisla As Boolean?

    <ToExport(SerialNumber:=16)>
    Public Property MnozstviProSpotrebniDan As Decimal?

    Public Property KoncentracePiva As Decimal?
    Public Property HmotnostKG As Decimal?
    Public Property HmotnostKGNetto As Decimal?
    Public Property PN As String
    Public Property Nenabizet As Boolean?
    Public Property Blokovat As Boolean?
    Public Property Stav As Int16?

    ''' <summary>
    ''' Zamek is a plain Boolean, so it always has a value and starts as False, even though it is
    ''' hidden.
    ''' </summary>
    <ToExport(Hide:=True)>
    Public Property Zamek As Boolean

    Public Property PocetJednotekVBaleni As Decimal?
    Public Property Energie As Decimal?
    Public Property Revize As Date?
    Public Property PrvotniZtrata As Decimal?

    <ToExport(Hide:=True)>
    Public Property NazevKod As String

    ''' <summary>
    ''' This code is both required and hidden, so validation needs it filled while its readable
    ''' counterpart, MernaJednotkaNazev, takes SerialNumber 7.
    ''' </summary>
    <ToExport(Hide:=True)>
    <Required>
    Public Property MernaJednotka As String

    <ToExport(Hide:=True)>
    Public Property VychoziMernaJednotka As String

    <ToExport(Hide:=True)>
    Public Property ZemePuvodu As String

    <ToExport(Hide:=True)>
    Public Property Vyrobce As String

    <ToExport(Hide:=True)>
    <Required>
    Public Property VyseSazbyDPH As String

    <ToExport(Hide:=True)>
    <Required>
    Public Property Skupina As String

    <ToExport(Hide:=True)>
    <Required>
    Public Property Katalog As String

    <ToExport(Hide:=True)>
    Public Property CelniSazebnik As String

    <ToExport(Hide:=True)>
    Public Property Druh As String

    <ToExport(Hide:=True)>
    Public Property PredmetPlneni As String

    <ToExport(Hide:=True)>
    Public Property SazbaSpotrebniDane As String

    <ToExport(Hide:=True)>
    Public Property ElektroOdpad As String

    ''' <summary>
    ''' Each Nazev property from here on matches a hidden code field above; for example, Katalog is
    ''' hidden while KatalogNazev gets SerialNumber 4.
    ''' </summary>
    <ToExport(SerialNumber:=4)>
    Public Property KatalogNazev As String

    <ToExport(SerialNumber:=5)>
    Public Property SkupinaNazev As String

    <ToExport(SerialNumber:=6)>
    Public Property DruhNazev As String

    <ToExport(SerialNumber:=7)>
    Public Property MernaJednotkaNazev As String

    <ToExport(SerialNumber:=8)>
    Public Property VychoziMernaJednotkaNazev As String

    <ToExport(SerialNumber:=9)>
    Public Property ZemePuvoduNazev As String

    <ToExport(SerialNumber:=10)>
    Public Property VyrobceNazev As String

    <ToExport(SerialNumber:=11)>
    Public Property VyseSazbyDPHNazev As String

    <ToExport(SerialNumber:=12)>
    Public Property CelniSazebnikNazev As String

    <ToExport(SerialNumber:=13)>
    Public Property PredmetPlneniNazev As String

    <ToExport(SerialNumber:=14)>
    Public Property SazbaSpotrebniDaneNazev As String

    <ToExport(SerialNumber:=15)>
    Public Property ElektroOdpadNazev As String

    Public Property Cena As Decimal?
    Public Property MenaNazev As String
    Public Property VychoziCenik As Boolean
    Public Property StockLevel As Decimal
    Public Property HasStoreDetail As Boolean

    ''' <summary>
    ''' Summary returns NazevKod, so it stays Nothing until NazevKod is set.
    ''' </summary>
    Public Overrides Property Summary As String
        Get
            Return NazevKod
        End Get
        Set(value As String)
        End Set
    End Property

    Public Overrides Property RowVersion As String

    ''' <summary>
    ''' EntityId reads Id on every call, so it always reflects the current Id.
    ''' </summary>
    Public Property EntityId As String Implements ILogItem.EntityId
        Get
            Return Id
        End Get
        Set(value As String)
        End Set
    End Property

    ''' <summary>
    ''' The entity name is fixed, so every product reports "Produkt" whatever its data.
    ''' </summary>
    Public Property EntityName As String Implements ILogItem.EntityName
        Get
            Return "Produkt"
        End Get
        Set(value As String)
        End Set
    End Property

    ''' <summary>
    ''' No log message is ever given, because the getter always returns Nothing.
    ''' </summary>
    Public Property LogMessage As String Implements ILogItem.LogMessage
        Get
            Return Nothing
        End Get
        Set(value As String)
        End Set
    End Property

    ''' <summary>
    ''' A product is never reported as dependent, since the getter returns False in every case.
    ''' </summary>
    Public Property IsDependent As Boolean Implements ILogItem.IsDependent
        Get
            Return False
        End Get
        Set(value As Boolean)
        End Set
    End Property

End Class
