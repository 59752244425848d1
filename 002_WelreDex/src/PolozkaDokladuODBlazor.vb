' Holds one line item of a document as a flat entity for a Blazor client and for export.
' Validation reads the Required attributes. The ToExport attributes either hide a property or give
' it a SerialNumber, and several properties share 7 or 12. A few read-only values are computed on
' each read from CenaSkladova, InventuraNalezeno and Mnozstvi. The ILogItem members return values
' derived from Doklad and ProduktKod, or constants, so any log entry for the item is keyed by
' Doklad rather than by the item's own Id.
Imports System.ComponentModel.DataAnnotations
Imports PridaTra

Public Class PolozkaDokladuODBlazor
    Inherits EntityChange
    Implements ILogItem

    Public Overrides Property Id As String
    ''' <summary>
    ''' Required, so validation fails when Mnozstvi is missing from bound input; as a non-nullable
    ''' Decimal it otherwise defaults to 0.
    ''' </summary>
    <Required>
    <ToExport(SerialNumber:=13)>
    Public Property Mnozstvi As Decimal

    <ToExport(SerialNumber:=14)>
    Public Property Vraceno As Decimal?
    Public Property CenaKatalogova As Decimal
    Public Property CenaSkladova As Decimal
    Public Property CenaSkladova2 As Decimal
    Public Property DodatecneNaklady As Decimal
    Public Property CenaBezDPH As Decimal
    Public Property CenaCelkem As Decimal
    Public Property CenaZaJednotku As Decimal
    Public Property CenaZahrnujeDPH As Boolean?
    Public Property Rabat As Decimal?
    Public Property SpotrebniDan As Decimal
    <ToExport(Hide:=True)>
    Public Property TransferDiff As Decimal?
    Public Property TransferedFrom As Boolean
    Public Property TransferedTo As Boolean
    Public Property Poznamka As String
    <ToExport(SerialNumber:=7)>
    Public Property ToStore As Boolean
    <ToExport(Hide:=True)>
    Public Property FixSC As Boolean?
    <ToExport(Hide:=True)>
    Public Property Potvrzeno As Short?
    <ToExport(Hide:=True)>
    Public Property ZdrojDoklad As Long?
    <ToExport(Hide:=True)>
    Public Property ZdrojDoklOznaceni As String
    <ToExport(Hide:=True)>
    Public Property Ean As String
    <ToExport(Hide:=True)>
    Public Property StavSkladu As Decimal
    <ToExport(Hide:=True)>
    Public Property StavPolozky As Decimal
    <ToExport(Hide:=True)>
    Public Property StavSarze As Decimal
    <ToExport(Hide:=True)>
    Public Property StavUmisteni As Decimal
    <Required>
    <ToExport(Hide:=True)>
    Public Property Doklad As String
    <Required>
    <ToExport(Hide:=True)>
    Public Property Sklad As String
    <Required>
    <ToExport(Hide:=True)>
    Public Property Produkt As String
    <ToExport(Hide:=True)>
    <Required>
    Public Property MernaJednotka As String
    <ToExport(Hide:=True)>
    Public Property PrimarniPolozkaDoklad As String
    <ToExport(Hide:=True)>
    Public Property Cinnost As String
    <ToExport(Hide:=True)>
    Public Property Sarze As String
    <ToExport(Hide:=True)>
    Public Property Umisteni As String
    <ToExport(Hide:=True)>
    Public Property Zakazka As String
    <ToExport(Hide:=True)>
    Public Property VyseSazbyDPH As String
    <ToExport(Hide:=True)>
    Public Property Umisteni2 As String
    <ToExport(SerialNumber:=1)>
    Public Property CisloDokladu As Integer
    <ToExport(SerialNumber:=2)>
    Public Property DatumDokladu As Date
    <ToExport(Hide:=True)>
    Public Property KursDokladu As Decimal
    <ToExport(SerialNumber:=3)>
    Public Property SkladNazev As String
    <ToExport(SerialNumber:=4)>
    Public Property ProduktKod As String
    <ToExport(SerialNumber:=5)>
    Public Property ProduktNazev As String
    <ToExport(SerialNumber:=6)>
    Public Property ProduktKodZakaznika As String
    <ToExport(SerialNumber:=7)>
    Public Property MernaJednotkaNazev As String
    <ToExport(SerialNumber:=7)>
    Public Property MernaJednotkaMnozstvi As String
    <ToExport(SerialNumber:=7)>
    Public Property CinnostNazev As String
    <ToExport(SerialNumber:=8)>
    Public Property SarzeNazev As String
    <ToExport(SerialNumber:=9)>
    Public Property UmisteniNazev As String
    <ToExport(SerialNumber:=10)>
    Public Property ZakazkaNazev As String
    <ToExport(SerialNumber:=11)>
    Public Property VyseSazbyDPHNazev As String
    <ToExport(SerialNumber:=12)>
    Public Property Umisteni2Nazev As String
    <ToExport(SerialNumber:=12)>
    Public Property Expirace As Date?
    <ToExport(SerialNumber:=15)>
    Public Property PokrytoRozdil As Decimal?
    <ToExport(Hide:=True)>
    Public Property VyrobniCisla As IEnumerable(Of String)
    ''' <summary>
    ''' Returns CenaSkladova only when it is negative, otherwise Nothing. For example, -5 gives -5
    ''' here and Nothing from InventurniPrebytek. The setter discards writes, so the value always
    ''' follows CenaSkladova.
    ''' </summary>
    Public Property InventurniZtrata As Decimal?
        Get
            If CenaSkladova < 0D Then Return CenaSkladova Else Return Nothing
        End Get
        Set(value As Decimal?)
            'pokoušeli jste se processor uložit, jeho property InventurniZtrata je možné jen číst, nikoliv zapisovat
        End Set
    End Property
    ''' <summary>
    ''' The complement of InventurniZtrata: at any moment exactly one of the two is non-Nothing, and
    ''' a CenaSkladova of 0 lands here as 0.
    ''' </summary>
    Public Property InventurniPrebytek As Decimal?
        Get
            If CenaSkladova >= 0D Then Return CenaSkladova Else Return Nothing
        End Get
        Set(value As Decimal?)
            'pokoušeli jste se processor uložit, jeho property InventurniPřebytek je možné jen číst, nikoliv zapisovat
        End Set
    End Property

    ''' <summary>
    ''' Computes InventuraNalezeno minus Mnozstvi with lifted nullable arithmetic. For example, 12
    ''' found minus 10 gives 2. While InventuraNalezeno is Nothing the result is Nothing, and
    ''' written values are ignored.
    ''' </summary>
    Public Property StavSkladuInventura As Decimal?
        Get
            Dim state As Decimal? = InventuraNalezeno
            Dim mn As Decimal = Mnozstvi
            Return state - mn
        End Get

        Set(value As Decimal?)
            'pokoušeli jste se processor uložit, jeho property StavSkladuInventura je možné jen číst, nikoliv zapisovat
        End Set
    End Property

    Public Property InventuraNalezeno As Decimal?
    <ToExport(Hide:=True)>
    Public Property DokladString As String

    ''' <summary>
    ''' Builds text such as "ABC (42)" from ProduktKod and CisloDokladu; assignments are dropped.
    ''' </summary>
    Public Overrides Property Summary As String
        Get
            Return ProduktKod & " (" & CStr(CisloDokladu) & ")"
        End Get
        Set(value As String)

        End Set
    End Property

    Public Overrides Property RowVersion As String

    ''' <summary>
    ''' Returns Doklad instead of Id, so a log entry for this item is filed under Doklad; the setter
    ''' ignores input.
    ''' </summary>
    Public Property EntityId As String Implements ILogItem.EntityId
        Get
            Return Doklad
        End Get
        Set(value As String)

        End Set
    End Property

    ''' <summary>
    ''' A constant name, regardless of the runtime type or the item's data.
    ''' </summary>
    Public Property EntityName As String Implements ILogItem.EntityName
        Get
            Return "DokladES"
        End Get
        Set(value As String)

        End Set
    End Property
    ''' <summary>
    ''' Only ProduktKod goes into the message, so two items of the same product in one document
    ''' produce identical messages.
    ''' </summary>
    Public Property LogMessage As String Implements ILogItem.LogMessage
        Get
            Return "product: " & ProduktKod
        End Get
        Set(value As String)

        End Set
    End Property

    ''' <summary>
    ''' Always True; writes have no effect.
    ''' </summary>
    Public Property IsDependent As Boolean Implements ILogItem.IsDependent
        Get
            Return True
        End Get
        Set(value As Boolean)

        End Set
    End Property
    ''' <summary>
    ''' MyBase.GetType still reports the runtime type, so this yields "PolozkaDokladuODBlazor", or a
    ''' subclass's name when called on a subclass.
    ''' </summary>
    Public Overrides Property BlazorEntityName As String
        Get
            Return MyBase.GetType.Name
        End Get
        Set(value As String)

        End Set
    End Property

End Class
